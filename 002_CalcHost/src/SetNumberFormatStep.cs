/*
 * Applies a standard number format to a cell range, chosen from a format name given as an
 * argument. ExecuteProcess reads the document, sheet, range bounds and format name from the
 * dictionary, and selects or creates the sheet through OfficeSession. It resolves the range and
 * gets the number-format table from the session's current document. A switch maps the name to a
 * format-type flag, asks getStandardFormat for the matching format key, and sets that key on the
 * range through a property named by a table string. Any failure, including a missing key or an
 * unmatched cast, is appended to Log.
 */
using System;
using System.Collections.Generic;
using System.Linq;

    internal sealed class SetNumberFormatStep : AgilityFramework.PipeManager.PipeProcessStep
    {
        private string documentName;
        private string sheetName;
        private string rangeStart;
        private string rangeEnd;
        private string formatType;
        private OfficeSession session;

        public SetNumberFormatStep()
        {
            this.session = null;
        }

        public override void ExecuteProcess(Dictionary<string, string> pStructArgs)
        {
            try
            {
                if (pStructArgs == null || pStructArgs.Count() == 0)
                {
                    throw new ArgumentNullException(StringTable.GetString(1622784798));
                }

                this.documentName = pStructArgs[StringTable.GetString(1622784811)];
                this.sheetName = pStructArgs[StringTable.GetString(1622784858)];
                this.rangeStart = pStructArgs[StringTable.GetString(1622784135)];
                this.rangeEnd = pStructArgs[StringTable.GetString(1622784176)];
                this.formatType = pStructArgs[StringTable.GetString(1622785266)];

                this.session = AgilityFramework.SingletonHelper<OfficeSession>.Instance;
                this.session.SelectOrCreateSheet(this.documentName, this.sheetName, true);

                // An empty or missing end cell leaves the start cell alone as the range, so only
                // that cell is formatted.
                string sRange = (!string.IsNullOrEmpty(this.rangeEnd)) ? this.rangeStart + StringTable.GetString(1622784998) + this.rangeEnd : this.rangeStart;
                this.session.currentRange = this.session.currentSheet.getCellRangeByName(sRange);
                var celladdress = (unoidl.com.sun.star.sheet.XCellRangeAddressable)this.session.currentRange;

                // Requires session.currentDocument to support number formats. Otherwise the cast
                // throws and the step only logs the error.
                var numberformatsup = (unoidl.com.sun.star.util.XNumberFormatsSupplier)this.session.currentDocument;
                var numberformats = (unoidl.com.sun.star.util.XNumberFormatTypes)numberformatsup.getNumberFormats();
                // Holds the integer format key returned by getStandardFormat. That key, not the
                // type flag, is what gets written to the range.
                var numberFormat = 0;

                // Each case compares the argument with a table string and passes a flag value from
                // the UNO NumberFormat constant group. 6 is the bitwise OR of 2 and 4.
                switch (this.formatType)
                {
                    case var format when format == StringTable.GetString(1622785248):
                        numberFormat = numberformats.getStandardFormat(0, new unoidl.com.sun.star.lang.Locale());
                        break;

                    case var format when format == StringTable.GetString(1622785054):
                        numberFormat = numberformats.getStandardFormat(8, new unoidl.com.sun.star.lang.Locale());
                        break;

                    case var format when format == StringTable.GetString(1622785033):
                        numberFormat = numberformats.getStandardFormat(2, new unoidl.com.sun.star.lang.Locale());
                        break;

                    case var format when format == StringTable.GetString(1622785028):
                        numberFormat = numberformats.getStandardFormat(6, new unoidl.com.sun.star.lang.Locale());
                        break;

                    case var format when format == StringTable.GetString(1622785079):
                        numberFormat = numberformats.getStandardFormat(1, new unoidl.com.sun.star.lang.Locale());
                        break;

                    case var format when format == StringTable.GetString(1622785057):
                        numberFormat = numberformats.getStandardFormat(64, new unoidl.com.sun.star.lang.Locale());
                        break;

                    case var format when format == StringTable.GetString(1622785104):
                        numberFormat = numberformats.getStandardFormat(1024, new unoidl.com.sun.star.lang.Locale());
                        break;

                    case var format when format == StringTable.GetString(1622785090):
                        numberFormat = numberformats.getStandardFormat(16, new unoidl.com.sun.star.lang.Locale());
                        break;

                    case var format when format == StringTable.GetString(1622785151):
                        numberFormat = numberformats.getStandardFormat(128, new unoidl.com.sun.star.lang.Locale());
                        break;

                    case var format when format == StringTable.GetString(1622785129):
                        numberFormat = numberformats.getStandardFormat(32, new unoidl.com.sun.star.lang.Locale());
                        break;

                    case var format when format == StringTable.GetString(1622785438):
                        numberFormat = numberformats.getStandardFormat(256, new unoidl.com.sun.star.lang.Locale());
                        break;

                    case var format when format == StringTable.GetString(1622785429):
                        numberFormat = numberformats.getStandardFormat(4, new unoidl.com.sun.star.lang.Locale());
                        break;

                    default:
                        // A format name that matches none of the cases falls through to flag 2048,
                        // so an unknown name still assigns a format instead of failing.
                        numberFormat = numberformats.getStandardFormat(2048, new unoidl.com.sun.star.lang.Locale());
                        break;
                }

                ((unoidl.com.sun.star.beans.XPropertySet)this.session.currentRange).setPropertyValue(StringTable.GetString(1622785655), new uno.Any(numberFormat));

                IsSuccess = true;
            }
            catch (Exception ex)
            {
                Log = Log + ex.Message.ToString();
            }
        }
    }
