using AgilityFramework;
using AgilityFramework.PipeManager;
using unoidl.com.sun.star.util;
using System;
using System.Collections.Generic;
using System.Linq;
using unoidl.com.sun.star.container;

/// <summary>
/// Protects or unprotects a sheet, selecting it first or creating it when it does not exist.
/// </summary>
internal sealed class SheetProtectionStep : PipeProcessStep
{
    private string filePath;
    private string sheetName;
    private string actionType;
    private string actionArg;
    private OfficeSession officeSession;

    /// <summary>
    /// Initializes a new instance of the <see cref="SheetProtectionStep"/> class.
    /// </summary>
    public SheetProtectionStep()
    {
        officeSession = null;
    }

    /// <inheritdoc/>
    public override void ExecuteProcess(Dictionary<string, string> parameters)
    {
        try
        {
            // An empty dictionary is rejected like null, so the step logs a message instead of
            // reaching the key lookups below.
            if (parameters == null || parameters.Count() == 0)
            {
                throw new ArgumentNullException(StringHelper.StringDecrypt(@"3%1z.9(838m&530r%9247ozruf$5q$0y%2ro#s$$2,,0ryxou!3262mx87682*.,37873mzoul"));
            }

            // All four keys must be present. A missing key makes the indexer throw, and the catch
            // turns that into a log entry.
            filePath = parameters[StringHelper.StringDecrypt(@"3%1z.9(838m&530r%9247ozruf$5q$0y%2ro#s$$2,,0ryxou!3262mx87682*.,37873myxo9l")];
            sheetName = parameters[StringHelper.StringDecrypt(@"3%1z.9(838m&530r%9247ozruf$5q$0y%2ro#s$$2,,0ryxou!3262mx87682*.,37!7873mr726987330!7838my64765")];
            actionType = parameters[StringHelper.StringDecrypt(@"069/47ox5o#7x1649/4870!3263mx877790046720z5u#l0x-(3%1393q$4%f06976")];
            actionArg = parameters[StringHelper.StringDecrypt(@"069/47ox5o#7x164907z090(34t%1q$o93)69s$0r%2p#q$o82%efr464z$2y3r72q&680#7v2-.29-v&.8,2r!4-9%18849z$11s!1569p")];

            officeSession = SingletonHelper<OfficeSession>.Instance;
            // The sheet must be selected or created first, because the cast and the protect call
            // act on whatever currentSheet holds afterwards.
            officeSession.SelectOrCreateSheet(filePath, sheetName, true);
            var protectable = (XProtectable)officeSession.currentSheet;

            // Any action value other than this one unprotects the sheet. actionArg is the password
            // in both branches.
            if (actionType.Equals(StringHelper.StringDecrypt(@"069/47ox5o#7x164:10(y-1q#/w$850.7789040461")))
            {
                protectable.protect(actionArg);
            }
            else
            {
                protectable.unprotect(actionArg);
            }

            this.IsSuccess = true;
        }
        catch (Exception ex)
        {
            // A failure leaves IsSuccess unchanged and only appends the message to Log.
            this.Log += ex.Message.ToString();
        }
    }
}
