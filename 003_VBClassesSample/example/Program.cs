// Shows the library at work: checks the credit, sends the message to the first mobile alone,
// sends it to all the mobiles as a batch, then polls that batch's delivery status.
// Usage: VBClassesSample.Example.exe ADDRESS USER PASSWORD COMPANY NUMBER MESSAGE MOBILE[,MOBILE...]
using System;
using VBClassesSample;

class Program
{
    static void Main(string[] args)
    {
        string address = args[0], user = args[1], password = args[2], company = args[3], number = args[4], message = args[5];
        string[] mobiles = args[6].Split(',');
        Console.WriteLine("Credit: " + new Cls_SMS.GetRemain().GetRemainCredit(user, password, company, address));
        Array single = new Cls_SMS.SMSSend().SendSMS_Single(message, mobiles[0], number, user, password, address, company, false);
        Console.WriteLine("Single: " + single.GetValue(0) + " " + single.GetValue(1));
        string[] batch = new Cls_SMS.SMSSend().SendSMS_Batch(message, mobiles, number, user, password, address, company, false);
        Console.WriteLine("Batch: " + batch[0] + " " + batch[1]);
        foreach (Cls_SMS.SMSStatus.STC_SMSStatus status in new Cls_SMS.SMSStatus().StatusSMS(user, password, address, company, company + "+" + batch[1]))
            Console.WriteLine(status.ReceiveNumber + ":" + status.DeliveryStatus);
    }
}
