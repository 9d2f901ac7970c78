/*
 * Compile-time constants shared by the app, grouped in field-less structs. There are composite
 * format strings for string.Format, bare patterns for ToString and ParseExact, and fixed strings
 * for sessions, cookies, routes, validation rule sets and query values. Because the values are
 * const, each use site gets a copy at build time, so a changed value needs the users rebuilt.
 */
using System;

namespace PRINETOR.Standard.Xamarin
{
    public struct NumberFormatter
    {
        /// <summary>
        /// The # specifier drops leading zeros and rounds to a whole number, so 12.6 formats as
        /// "13" and zero formats as an empty string.
        /// </summary>
        public const string GeneralFormat = "{0:#}";
        /// <summary>
        /// Groups thousands and keeps two decimals, so 1234.5 gives "1,234.50" where the current
        /// culture uses comma and period; the separators follow the current culture.
        /// </summary>
        public const string DecimalFormat = "{0:#,##0.00}";
        /// <summary>
        /// Same as DecimalFormat but with no grouping: 1234.5 gives "1234.50", and 0.5 gives "0.50"
        /// because of the 0 before the point.
        /// </summary>
        public const string DecimalFormatWithoutComma = "{0:#0.00}";
        /// <summary>
        /// Groups thousands with no decimals, so 1234567.8 rounds to "1,234,568".
        /// </summary>
        public const string IntegerFormat = "{0:#,0}";

        /// <summary>
        /// These bare patterns match the composite strings above and are for ToString(format)
        /// rather than string.Format.
        /// </summary>
        public const string DecimalWithoutComma = "#0.00";
        public const string Decimal = "#,##0.00";
        public const string Integer = "#,0";
    }

    public struct DateFormatter
    {
        /// <summary>
        /// In these patterns the / is replaced by the current culture's date separator, so the
        /// output can differ from a literal slash.
        /// </summary>
        public const string DateFormat = "{0:dd/MM/yyyy}";
        public const string TimeFormat = "{0:HH:mm:ss}";
        public const string DateTimeFormat = "{0:dd/MM/yyyy HH:mm:ss}";

        /// <summary>
        /// The ddd specifier is the abbreviated weekday name, not the day number, so 15 June 2008
        /// gives "Sun June 2008" in an English culture.
        /// </summary>
        public const string FullDateFormat = "{0:ddd MMMM yyyy}";
        public const string FullDateTimeFormat = "{0:ddd MMMM yyyy HH:mm:ss}";

        public const string SortableDateFormat = "{0:yyyyMMdd}";
        public const string SortableDateTimeFormat = "{0:yyyyMMdd_HHmmss}";

        /// <summary>
        /// The ffff specifier writes four digits of fractional seconds, so 15/06/2008 21:15:07.1234
        /// gives "15062008_211507_1234".
        /// </summary>
        public const string TimeStampFormat = "{0:ddMMyyyy_HHmmss_ffff}";

        public const string Date = "dd/MM/yyyy";
        public const string DatePickerFormat = "DD/MM/YYYY";
        public const string Time = "HH:mm:ss";
        public const string TimeWithoutSecond = "HH:mm";
        public const string DateTime = "dd/MM/yyyy HH:mm";
        public const string SortableDate = "yyyyMMdd";
        public const string SortableDateTime = "yyyyMMdd_HHmmss";
        public const string DateTime24 = "dd/MM/yyyy HH:mm";

        /// <summary>
        /// The T is copied as a literal, so 15 June 2008 21:15:07 gives "2008-06-15T21:15:07";
        /// DateTimey_M_d_H_m_s holds the same pattern.
        /// </summary>
        public const string DateTimeT24 = "yyyy-MM-ddTHH:mm:ss";
        public const string DateTimeMdy_Hms = "MM/dd/yyyy HH:mm:ss";

        public const string DateTimeISO = "o";//2008-06-15T21:15:07.0000000+07:00
        public const string DateTimey_M_d_H_m_s = "yyyy-MM-ddTHH:mm:ss";
        public const string DateTimedMy_Hms = "dd/MM/yyyy HH:mm:ss";
        public const string DateFull = "dd MMMM yyyy";
    }

    public struct ConnectionStringName
    {
        public const string Standard = "Standard";
    }

    public struct TypeQuery
    {
        public const string All = "All";
        public const string Auction = "Auction";
        public const string FixedPrice = "FixedPrice";
        public const string FixedPriceAndAuction = "FixedPriceAndAuction";
        public const string ComingSoon = "ComingSoon";

    }

    /// <summary>
    /// FixedPrice and FixedPriceAndAuction differ from the TypeQuery values by spaces and case, so
    /// those pairs never compare equal.
    /// </summary>
    public struct SellingType
    {
        public const string Auction = "Auction";
        public const string FixedPrice = "Fixed Price";
        public const string FixedPriceAndAuction = "Fixed Price and Auction";
    }

    public struct AuctionStatus
    {
        public const int AuctionEnd = 23;
        public const int LiveAuctions = 21;
        public const int BeforeTime = 25;
    }

    public struct YesNo
    {
        public const string Yes = "Y";
        public const string No = "N";
    }

    public struct WebFlag
    {
        public const string Show = "S";
        public const string Hide = "H";
    }

    public struct ExportFileExtension
    {
        public const string PDF = "PDF";
        public const string Excel = "Excel";
    }

    public struct ValidationRuleSet
    {
        public const string Insert = "Insert";
        public const string Update = "Update";
        public const string Delete = "Delete";
        public const string RegisterBuyer = "RegisterBuyer";
        public const string RegisterOAuth = "RegisterOAuth";
        public const string UpdateOAuth = "UpdateOAuth";
        public const string EditBuyer = "EditBuyer";
        public const string ChangePassword = "ChangePassword";
        public const string ReturnDeposit = "ReturnDeposit";
    }


    public struct LogCategory
    {
        public const string General = "General";
        public const string Error = "Error";
    }

    public struct LocalizeConstant
    {
        public const string UICultureSessionName = "UICulture";
        public const string RouteName = "Localization";
        public const string RouteNameParamLang = "lang";
        public const string CookieName = "Localization";
        public const string GlobalProgramCode = "NETSHARED";
        public const string ThaiLanguageCode = "TH";
        public const string EnglishLanguageCode = "EN";
    }

    public struct PurchaseHistoryCondition
    {
        public const int WaitForPayment = 13;
    }

    public struct SessionName
    {
        public const string UserAccount = "UserAccount";
        public const string ItemInCart = "ItemInCart";
        public const string BuyNow = "BuyNow";
    }

    public struct CookieUser
    {
        public const string User = "Cookie";
        public const string CookieId = "CookieId";
        public const string CookiePassword = "CookiePassword";
        public const string ItemNoCart = "ItemNoCart";
    }
}
