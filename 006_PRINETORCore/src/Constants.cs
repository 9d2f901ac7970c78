/*
 * Shared string constants grouped into empty structs: keys for configuration, cookies, session and
 * localization, date and number format patterns, single-letter flags, validation rule set names,
 * log categories and export types. The formatting groups come in two shapes: composite items
 * wrapped as {0:...} for string.Format, and bare patterns for ToString or ParseExact. Nothing here
 * holds state or needs a call order, and callers depend only on the exact string values.
 */
using System;

namespace PRINETOR.Core
{
    /// <summary>
    /// ConnectionStringName Structure
    /// </summary>
    public struct ConnectionStringName
    {
        public const string Standard = "Standard";
    }

    /// <summary>
    /// CookieUser Structure
    /// </summary>
    public struct CookieUser
    {
        public const string User = "Cookie";
        public const string CookieId = "CookieId";
        public const string CookiePassword = "CookiePassword";
        public const string ItemNoCart = "ItemNoCart";
    }

    /// <summary>
    /// LocalizeConstant Structure
    /// </summary>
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

    /// <summary>
    /// DateFormatter Structure
    /// </summary>
    public struct DateFormatter
    {
        /// <summary>
        /// Composite items to pass as the format argument of string.Format; in these custom
        /// patterns / and : are culture-dependent separators, and d gives the day with no leading
        /// zero while MM pads the month, so the fifth of March formats as 5/03 followed by the
        /// four-digit year.
        /// </summary>
        public const string DateFormat = "{0:d/MM/yyyy}";
        public const string TimeFormat = "{0:HH:mm:ss}";
        public const string DateTimeFormat = "{0:d/MM/yyyy HH:mm:ss}";
        /// <summary>
        /// ddd is the abbreviated weekday name, not the day number, so this pattern yields weekday,
        /// full month name and year with no day of month.
        /// </summary>
        public const string FullDateFormat = "{0:ddd MMMM yyyy}";
        public const string FullDateTimeFormat = "{0:ddd MMMM yyyy HH:mm:ss}";
        public const string SortableDateFormat = "{0:yyyyMMdd}";
        public const string SortableDateTimeFormat = "{0:yyyyMMdd_HHmmss}";
        /// <summary>
        /// ffff adds ten-thousandths of a second after the seconds.
        /// </summary>
        public const string TimeStampFormat = "{0:ddMMyyyy_HHmmss_ffff}";

        /// <summary>
        /// Bare patterns without braces, for DateTime.ToString or ParseExact rather than
        /// string.Format.
        /// </summary>
        public const string Date = "d/MM/yyyy";
	    /// <summary>
	    /// DD and YYYY are not .NET day or year specifiers, so this string only makes sense to code
	    /// that reads those upper-case tokens itself.
	    /// </summary>
	    public const string DatePickerFormat = "DD/MM/YYYY";
	    public const string Time = "HH:mm:ss";
	    public const string TimeWithoutSecond = "HH:mm";
	    public const string DateTime = "d/MM/yyyy HH:mm";
	    public const string SortableDate = "yyyyMMdd";
	    public const string SortableDateTime = "yyyyMMdd_HHmmss";
	    /// <summary>
	    /// Same value as DateTime and DateTimedMy_Hm; all three use the 24-hour HH.
	    /// </summary>
	    public const string DateTime24 = "d/MM/yyyy HH:mm";
	    public const string DateTimeT24 = "yyyy-MM-ddTHH:mm:ss";
	    public const string DateTimeMdy_Hms = "MM/dd/yyyy HH:mm:ss";
        /// <summary>
        /// The standard round-trip specifier o, giving ISO 8601 text with seven fractional-second
        /// digits and an offset or Z depending on the value's Kind.
        /// </summary>
        public const string DateTimeISO = "o";
        public const string DateTimey_M_d_H_m_s = "yyyy-MM-ddTHH:mm:ss";
        public const string DateTimedMy_Hms = "d/MM/yyyy HH:mm:ss";
        public const string DateTimedMy_Hm = "d/MM/yyyy HH:mm";
	    public const string DateFull = "d MMMM yyyy";
	    public const string DateWithAbbreviatedMonth = "d MMM yyyy";
        public const string DateMonthYear = "MMMM yyyy";
        public const string DateWithAbbreviatedMonthYear = "d MMM yy";
    }    

    /// <summary>
    /// NumberFormatter Structure
    /// </summary>
    public struct NumberFormatter
    {
        // Number format string
        public const string GeneralFormat = "{0:#}";
        /// <summary>
        /// With #,##0.00 the value 1234.5 prints as 1,234.50 and 0.5 as 0.50, because the 0 before
        /// the point forces a leading digit.
        /// </summary>
        public const string DecimalFormat = "{0:#,##0.00}";
	    public const string DecimalFormatWithoutComma = "{0:#0.00}";
	    /// <summary>
	    /// #,0 rounds away fractions and groups thousands, so 1234.6 prints as 1,235.
	    /// </summary>
	    public const string IntegerFormat = "{0:#,0}";

        // Number format
        public const string DecimalWithoutComma = "#0.00"; // For display X.XX
	    public const string Decimal = "#,##0.00";  // For display X,XXX,XXX.XX
	    public const string Integer = "#,0";  // For display X,XXX,XXX
    }

    /// <summary>
    /// YesNo Structure
    /// </summary>
    public struct YesNo
    {
        public const string Yes = "Y";
        public const string No = "N";
    }

    /// <summary>
    /// WebFlag Structure
    /// </summary>
    public struct WebFlag
    {
        public const string Show = "S";
        public const string Hide = "H";
    }

    /// <summary>
    /// ValidationRuleSet Structure
    /// </summary>
    /// <remarks>
    /// Value of rule sets to guide the ValidationInterceptor to foucs validation rule.
    /// </remarks>
    public struct ValidationRuleSet
    {
        /// <summary>
        /// Names passed through the rulesets parameters of IService Insert, Update, Delete and
        /// DeleteByCriteria to select which validation rules apply.
        /// </summary>
        public const string InsertCorporation = "InsertCorporation";
        public const string UpdateCorporation = "UpdateCorporation";
        public const string InsertPersonal = "InsertPersonal";
        public const string UpdatePersonal = "UpdatePersonal";
        public const string Insert = "Insert";
        public const string Update = "Update";
        public const string Delete = "Delete";
    	public const string InsertRegisterByEmail = "InsertRegisterByEmail";
    	public const string UpdateChangePassword = "UpdateChangePassword";
    	public const string UpdateInfoByEmail = "UpdateInfoByEmail";
        public const string UpdateInfo = "UpdateInfo";
    }

    /// <summary>
    /// SessionName Structure
    /// </summary>
    public struct SessionName
    {
        public const string UserAccount = "UserAccount";        
        public const string ItemInCart = "ItemInCart";
        public const string BuyNow = "BuyNow";
    }

    /// <summary>
    /// LogCategory Structure
    /// </summary>
    public struct LogCategory
    {
        public const string General = "General";
	    public const string Error = "Error";
    }

    /// <summary>
    /// ExportFileExtension Structure
    /// </summary>
    public struct ExportFileExtension
    {
        /// <summary>
        /// Values are format names rather than dotted file extensions.
        /// </summary>
        public const string PDF = "PDF";
        public const string Excel = "Excel";
    }
}
