using System.Collections.Generic;

namespace ALM.DTO
{
    /// <summary>
    /// ParameterCode Constant
    /// </summary>
    public struct ParameterCode
    {
        /// <summary>
        /// Email Address email eF contact
        /// WP04
        /// </summary>
        public const string WPAdmin = "WPAdmin";

        /// <summary>
        /// Email Address email eF contact
        /// WP03
        /// </summary>
        public const string EFContact = "EFContact";


        /// <summary>
        /// parameter code ValitTo
        /// WP03
        /// </summary>
        public const string WPValidTo = "WP03";

        /// <summary>
        /// WPLimitItemProxy
        /// WP01
        /// </summary>
        public const string WPLimitItemProxy = "WP01";

        /// <summary>
        /// WPLimitTimeProxy
        /// WP02
        /// </summary>
        public const string WPLimitTimeProxy = "WP02";

        /// <summary>
        /// WPFavouriteItemLimit
        /// WP04
        /// </summary>
        public const string WPFavouriteItemLimit = "WP04";


        /// <summary>
        /// Display Image URL.
        /// </summary>
        public const string DisplayImageURL = "006";

        /// <summary>
        /// Base URL for Access API services.
        /// </summary>
        public const string BaseUrl = "12";

        /// <summary>
        /// Email subject prefix for use in SMTP messages
        /// </summary>
        public const string EmailMessageQueue = "01";

        /// <summary>
        /// SMTP server address for sending mail
        /// </summary>
        public const string EmailServer = "02";

        /// <summary>
        /// SMTP server port used for sending mail
        /// </summary>
        public const string EmailServerPort = "03";

        /// <summary>
        /// Username to use if SMTP server requires credentials
        /// </summary>
        public const string EmailUsername = "04";

        /// <summary>
        /// Password to use if SMTP server requires credentials
        /// </summary>
        public const string EmailPassword = "05";

        /// <summary>
        /// Maximum Number of Retries to send email job
        /// </summary>
        public const string EmailRetryLimit = "06";

        /// <summary>
        /// Email Enable SSL
        /// </summary>
        public const string EmailEnableSSL = "07";

        /// <summary>
        /// SMS Enable SSL
        /// </summary>
        public const string SMSEnableSSL = "08";

        /// <summary>
        /// SMS Server Address
        /// </summary>
        public const string SMSServerAddress = "09";

        /// <summary>
        /// SMS Server Port
        /// </summary>
        public const string SMSServerPort = "10";

        /// <summary>
        /// SMS UTF8 Enabled
        /// </summary>
        public const string SMSUTF8Enabled = "11";

        /// <summary>
        /// SMS Proxy Mode Enabled
        /// </summary>
        public const string SMSProxyModeEnabled = "12";

        /// <summary>
        /// SMS Proxy Host Address
        /// </summary>
        public const string SMSProxyHostAddress = "13";

        /// <summary>
        /// SMS Proxy Host Port
        /// </summary>
        public const string SMSProxyHostPort = "14";

        /// <summary>
        /// SMS Username to use if SMTP server requires credentials
        /// </summary>
        public const string SMSUsername = "15";

        /// <summary>
        /// SMS Password to use if SMTP server requires credentials
        /// </summary>
        public const string SMSPassword = "16";

        /// <summary>
        /// Subject Prefix for SMS
        /// </summary>
        public const string SMSMessageQueue = "19";

        /// <summary>
        /// Menu Image for showing Banner image (13-16:9)
        /// </summary>
        public const string MenuImage = "49";

        /// <summary>
        /// Product Category Image for showing Banner image (16:9)
        /// </summary>
        public const string ProductCategoryImage = "50";

        /// <summary>
        /// Logo Associated Image in Preferences
        /// </summary>
        public const string Logo = "51";


        /// <summary>
        /// Attachment Upload path
        /// </summary>
        public const string UserAttachments = "52";

        /// <summary>
        /// Attachment Upload path
        /// </summary>
        public const string AttachmentUploadPath = "53";

        /// <summary>
        /// DefaultLangBuyer - English
        /// </summary>
        public const string DefaultLangBuyer = "002";

        /// <summary>
        /// DefaultLangVisitor - English
        /// </summary>
        public const string DefaultLangVisitor = "002";

        /// <summary>
        /// ALM Admin Email
        /// </summary>
        public const string ALMAminEmail = "17";

        /// <summary>
        /// ALM Admin Name
        /// </summary>
        public const string ALMAminName = "18";


        /// <summary>
        /// GCM Sender Id
        /// </summary>
        public const string GCMSenderID = "20";

        /// <summary>
        /// GCM API key
        /// </summary>
        public const string GCMApiKey = "21";

        /// <summary>
        /// GCM URL
        /// </summary>
        public const string GCMUrl = "22";

        /// <summary>
        /// Max Notification Number
        /// </summary>
        public const string MaxNotificationNumber = "23";

        /// <summary>
        ///File Extention
        /// </summary>
        public const string FileExtension = "25";
        /// <summary>
        /// UploadFile
        /// </summary>
        public const string UploadFile = "10";

        /// <summary>
        /// File size
        /// </summary>
        public const string AttachmentFileSize = "30";

        /// <summary>
        /// MaxThumbnailWidth
        /// </summary>
        public const string MaxThumbnailWidth = "26";

        /// <summary>
        /// MaxThumbnailHeight
        /// </summary>
        public const string MaxThumbnailHeight = "27";

        /// <summary>
        /// ThumbnailPath
        /// </summary>
        public const string ThumbnailPath = "28";

        /// <summary>
        /// OptimalPath
        /// </summary>
        public const string OptimalPath = "29";

        /// <summary>
        /// ProductionImage
        /// </summary>
        public const string ProductionImage = "13";

        /// <summary>
        /// AttachmentFilePath
        /// </summary>
        public const string AttachmentFilePath = "20";

        /// <summary>
        ///  UploadPath
        /// </summary>
        public const string ALMUploadPath = "31";

        /// <summary>
        /// Favourite Notification reserve date.
        /// </summary>
        public const string FavoriteNotifyDay = "32";

        /// <summary>
        /// Favourite Notification Template
        /// </summary>
        public const string FavoriteNotifyTemplate = "33";

        /// <summary>
        /// Image Sequence Do not Show
        /// </summary>
        public const string ImageSeqNotShow = "34";

        /// <summary>
        /// AnalyticTrackingID
        /// </summary>
        public const string AnalyticTrackingID = "35";

        /// <summary>
        /// Company Link
        /// </summary>
        public const string CompanyLink = "36";

        /// <summary>
        /// Term And Condition Link
        /// </summary>
        public const string TermAndConditionLink = "37";

        /// <summary>
        /// Inspected Link
        /// </summary>
        public const string InspectedLink = "38";

        /// <summary>
        /// ContactUs Link
        /// </summary>
        public const string ContactUsLink = "39";

        /// <summary>
        /// PageSize = 40
        /// </summary>
        public const string PageSize = "40";

        /// <summary>
        /// PlaceHolder = 41
        /// </summary>
        public const string PlaceHolder = "41";
        /// <summary>
        ///  GoogleMapsLink
        /// </summary>
        public const string GoogleMapsLink = "42";

        /// <summary>
        /// Email Admin
        /// </summary>
        public const string EmailAdmin = "45";

        /// <summary>
        /// Message Share Link 
        /// </summary>
        public const string MessageShareLink = "46";

        /// <summary>
        /// Base Url Icon
        /// </summary>
        public const string BaseUrlIcon = "47";

        /// <summary>
        /// Maximum Number of Retries to send SMS job
        /// </summary>
        public const string SMSRetryLimit = "48";

        /// <summary>
        /// Message Base Url BackOffice=54
        /// </summary>
        public const string BaseUrlBackOffice = "54";

        /// <summary>
        /// Email Expiry Date in Minutes
        /// </summary>
        public const string EmailExpiryDateMinutes = "55";

        /// <summary>
        /// SMS Expiry Date in Minutes
        /// </summary>
        public const string SMSExpiryDateMinutes = "56";
        /// <summary>
        /// Message WP of Base URL : 57
        /// </summary>
        public const string BaseURLWebWP = "57";

        /// <summary>
        /// Line Id URL
        /// </summary>
        public const string UrlLineId = "58";

        /// <summary>
        /// Token expired hour
        /// </summary>
        public const string TokenExpirationHour = "59";
        /// <summary>
        /// Thai Mobile Phone Number Max length
        /// </summary>
        public const string ThaiPhoneNumberMaxLength = "60";
        /// <summary>
        /// Thai Phone Code
        /// </summary>
        public const string ThaiPhoneCode = "61";
        /// <summary>
        /// Foreign Phone Code Max Length
        /// </summary>
        public const string ForeignPhoneCodeMaxLength = "62";

        /// <summary>
        /// Parameter Code for Upload Attachments AD domain
        /// </summary>
        public const string UploadAttachmentUserDomain = "63";

        /// <summary>
        /// Parameter Code for Upload Attachments Username
        /// </summary>
        public const string UploadAttachmentUsername = "64";

        /// <summary>
        /// Parameter Code for Upload Attachments Password
        /// </summary>
        public const string UploadAttachmentPassword = "65";
        /// <summary>
        /// Max Proxy
        /// </summary>
        public const string MaxProxyLength = "66";
        /// <summary>
        /// History Stack Size
        /// </summary>
        public const string HistoryStackSize = "67";
        /// <summary>
        /// Android Version
        /// </summary>
        public const string AndroidVersion = "68";
        /// <summary>
        /// iOS Version
        /// </summary>
        public const string iOSVersion = "69";
        /// <summary>
        /// PlayStore URL
        /// </summary>
        public const string PlayStoreURL = "70";
        /// <summary>
        /// AppStore URL
        /// </summary>
        public const string AppStoreURL = "71";
        /// <summary>
        /// Notice Image Horizontal
        /// </summary>
        public const string NoticeImageHorizontal = "72";
        /// <summary>
        /// Notice Image Vertical
        /// </summary>
        public const string NoticeImageVertical = "73";

        /// <summary>
        ///  Default Company Code
        /// </summary>
        public const string DefaultCompanyCode = "74";

        /// <summary>
        /// eAutcionFilePath
        /// </summary>
        public const string eAcutionFilePath = "12";
        /// <summary>
        /// WPFilesParent
        /// </summary>
        public const string WPFilesParent = "Parent";
        /// <summary>
        /// PayInSlipForm
        /// </summary>
        public const string PayInSlipForm = "PIS";
        /// <summary>
        /// WebApiUri
        /// </summary>
        public const string WebApiUrl = "24";

        /// <summary>
        /// Api Download Catalog
        /// </summary>
        public const string ApiDownloadCatalog = "75";

        /// <summary>
        /// App Store ID
        /// </summary>
        public const string AppStoreID = "76";

        /// <summary>
        /// App Store Scheme
        /// </summary>
        public const string AppStoreScheme = "77";

        /// <summary>
        /// App Store Url 
        /// </summary>
        public const string AppStoreUrl = "78";

        /// <summary>
        /// Play Store Url 
        /// </summary>
        public const string PlayStoreUrl = "79";

        /// <summary>
        /// Play Store Package Name 
        /// </summary>
        public const string PlayStorePackageName = "80";

        /// <summary>
        /// Consent day
        /// </summary>
        public const string ConsentDay = "ConsentDay";
    }
}
