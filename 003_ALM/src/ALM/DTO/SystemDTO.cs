/*
 * Gathers the app's shared constants. The API struct builds the server's base and token addresses
 * from one static Url and lists relative endpoint paths. ALMDefault holds client defaults such as
 * type-name pieces, upload slot numbers, file names and a megabyte size. A set of small classes
 * holds the short string codes for statuses, document types, flags and member types. Two mapped
 * entity classes describe product categories and auction events, each tagged with a business-layer
 * type and table. The only static state that can change is API.Url and LanguageLabel.Labels, and
 * both are shared by the whole process.
 */
using System;
using System.Collections.Generic;

namespace ALM.DTO
{
    /// <summary>
    /// Serves only as a holder for static and constant members. Its instances carry no data, so new
    /// API() adds nothing.
    /// </summary>
    public struct API
    {
        /// <summary>
        /// Set this before reading BaseUrl or BaseUrlToken, and end it with a separator, because
        /// both append text with no slash. With Url "X/", BaseUrl gives "X/api/" and BaseUrlToken
        /// gives "X/Token". While Url is null, C# concatenation treats it as empty, giving just
        /// "api/" and "Token".
        /// </summary>
        public static string Url;

        /// <summary>
        /// Recomputed on every read, so changing Url later takes effect at once for every caller.
        /// </summary>
        public static string BaseUrl
        {
            get
            {
                return Url + "api/";
            }
        }

        public static string BaseUrlToken
        {
            get
            {
                return Url + "Token";
            }
        }

        #region SHARE ITEM

        /// <summary>
        /// A composite format string: string.Format fills {0} with the item code and {1} with the
        /// auction item ID, so A1 and 7 give "...ItemCode=A1&amp;AuctionItemID=7". It holds no host
        /// and no api/ segment.
        /// </summary>
        public const string ShareItemLink = "WebForms/GalleryLookUp.aspx?ItemCode={0}&AuctionItemID={1}";

        #endregion

        #region PlaceHolder

        public const string GetPlaceHolder = "Web/PlaceholderImage";

        #endregion

        #region Flag Parameter

        /// <summary>
        /// The endpoint constants below are paths relative to a base address. Those ending in "/"
        /// can take a further segment appended directly. Those without one, such as GetGCMSenderID,
        /// need a separator added before anything is appended.
        /// </summary>
        public const string GetMenuByProfileCode = "Menu/GetMenuByProfileCode/";

        public const string GetPrefixByLanguage = "Register/GetPrefix/";

        public const string GetCountry = "Register/GetCountry/";

        public const string GetProvince = "Register/GetProvince/";

        public const string GetDistrict = "Register/GetDistrict/";

        public const string GetPasswordPolicy = "Register/GetPasswordPolicy/";

        public const string GetLangListItemSetting = "Settings/GetLangListItem/";

        public const string GetYearListItemSetting = "Settings/GetYearListItem/";

        public const string GetTimeListItemSetting = "Settings/GetTimeListItem/";

        public const string GetAuctionEvent = "AuctionEvent/GetAuctionEventList/";

        public const string GetAuctionEventSite = "AuctionEvent/GetAuctionEventSite/";

        public const string GetAuctionEventLane = "AuAuctionEventLane/GetAuAuctionEventLaneList/";

        public const string GetProductCategory = "Register/GetProductCategory/";

		#endregion

		#region User


		public const string PostRegisterUser = "Register/PostRegisterUser/";

		public const string ResetOTP = "Register/PostResetOTP/";

		public const string ConfirmAccountSMS = "Register/PostConfirmAccountSMS/";

		public const string GetCheckValidationRegister = "Register/GetCheckValidationRegister/";

		public const string GetCheckDuplicateUserCode = "Register/GetCheckDuplicateUserCode/";

		public const string GetCheckFormatPassword = "Register/GetCheckFormatPassword/";

		public const string ConfirmAccount = "Register/GetConfirmAccount/";

		public const string PostForgetPassword = "ForgetPassword/PostForgetPassword/";

		public const string GetGCMSenderID = "Parameter/GetGCMSenderID";

		public const string GetAnalyticTrackingID = "Parameter/GetAnalyticTrackingID";

		public const string GetHistoryStackSize = "Parameter/GetHistoryStackSize";

		public const string GetChangePassword = "MyInformation/GetChangePassword";

		public const string GetMyInformation = "MyInformation/GetMyInformation";

		public const string PostUpdateUser = "MyInformation/PostUpdateUser";

		public const string GetOTP = "Register/PostGetOTP/";

		public const string Logout = "Account/GetLogout/";

		public const string PostUpdateUserProductCategory = "MyInformation/PostUpdateUserProductCategory/";

		public const string GetProductCategoryBuyer = "MyInformation/GetProductCategoryBuyer/";

		public const string GetBuyer = "MyInformation/GetBuyer/";

		public const string GetPasswordPolicyByUserCode = "MyInformation/GetPasswordPolicyByUserCode/";

		public const string GetCheckOldPassword = "MyInformation/GetCheckOldPassword/";

		/// <summary>
		/// Same action name as GetCheckFormatPassword, but under MyInformation instead of Register.
		/// The prefix in the constant name keeps the two apart.
		/// </summary>
		public const string MyInformationGetCheckFormatPassword = "MyInformation/GetCheckFormatPassword/";

		#endregion

		#region Attachments

		public const string GetFileExtension = "Attachment/GetFileExtension/";

		public const string GetFileUpload = "Attachment/GetFileUpload/";

		public const string PostUploadAttachments = "Attachment/PostUploadAttachments/";

		public const string PostSendEmailAttachments = "Attachment/PostSendEmailAttachments/";

		#endregion

		#region Notification

		public const string SendUniqueID = "Account/PostUniqueID/";

		public const string GetNotification = "Notification/GetNotification";
		
		public const string GetNotificationNumber = "Notification/GetNotificationNumber";

		public const string PostRemoveNotification = "Notification/PostRemoveNotification";

		#endregion

		#region Proxy

		public const string GetMyAccount = "MyInformation/GetMyAccount/";

		public const string GetMyProxyBid = "Proxy/GetMyProxyBid/";

		//GetSoProxyBidByUser
		public const string GetMyProxyByUser = "User/GetSoProxyBidByUser/";

		#endregion

		#region Auction

		public const string PostSearchResultList = "Search/GetSearchResultList/";

        public const string GetAuctionItem = "AuAuctionItem/GetAuAuctionItemList/";

        public const string GetSubModelListItem = "Search/GetSubModelItemList/";

        public const string GetGearListItem = "Search/GetGearItemList/";

        public const string GetCcListItem = "Search/GetCcItemList/";

        public const string GetModelListItem = "Search/GetModelItemList/";

        public const string GetProductCategoryListItem = "Search/GetProductCategoryItemList/";

        public const string GetBrandListItem = "Search/GetBrandItemList/";

        public const string GetManufacturerYears = "Search/GetManufacturerYears/";

		public const string GetMyFavoriteItems = "Favorite/GetMyFavoriteItems/";

		public const string PostDeleteProxy = "Proxy/PostDeleteProxy/";

		public const string PostDeleteFavorite = "Favorite/PostDeleteFavorite/";

		public const string GetAttachmentFileSize = "Attachment/GetAttachmentFileSize/";

		public const string GetProductDetailByItem = "ProductDetail/GetProductDetailByItem/";

		public const string GetSaveFavoritesItem = "ProductDetail/GetSaveFavoritesItem/";

		public const string PostLogError = "Log/PostLog/";

		public const string GetSaveProxy = "ProductDetail/GetSaveProxy/";

		public const string GetMyAuction = "User/GetMyAuction/";

		public const string GetMyAuctionHistory = "User/GetMyAuctionHistory/";

		public const string GetAuctionHistoryByDateItems = "User/GetAuctionHistoryByDateItems/";

		public const string GetCancelProxy = "ProductDetail/GetCancelProxy/";
		#endregion

		#region Contact Us /Task

		public const string GetRequestTypeList = "Problem/GetRequestTypeListItem/";

		public const string GetRegisterUser = "Problem/GetRegisterUser/";

		public const string GetAboutUs = "ContactUs/GetAboutUs/";

		public const string GetTermAndCondition = "ContactUs/GetTermAndCondition/";

		public const string GetInspection = "ContactUs/GetInspection/";

		public const string GetContactUs = "ContactUs/GetContactUs/";

		public const string PostProblem = "Problem/PostProblem";

        #endregion

        #region Payment

        /// <summary>
        /// GetCatalogPrintingFile further down uses the same GetFile action under
        /// AuAuctionEventLane, so only the controller part tells it apart from GetReceiptFile.
        /// </summary>
        public const string ReceiptPrinting = "ProductDetail/GetReceiptPrinting";

        public const string GetReceiptFile = "ProductDetail/GetFile";

        #endregion

        #region SiteMap

        public const string GetAuctionSiteMap = "AuctionSiteMap/GetAuctionSiteMap/";

        #endregion

        #region Share

        public const string GetMessageShareLink = "Parameter/GetMessageShareLink";

        #endregion

        #region Managepage Role

        public const string GetCheckRoleBuyerUser = "MyInformation/GetCheckRoleBuyerUser/";

        #endregion

        #region LineIDLink
        public const string GetLineIdLink = "Parameter/GetLineIdLink";
        #endregion

        #region Register

        public const string GetDefaultMobileByCountry = "Register/GetDefaultMobileByCountry/";

        public const string GetWebPortalLink = "Parameter/GetWebPortalLink";

		#endregion

		#region WarehouseMap

		public const string GetWareHouseMap = "AuctionSiteMap/GetWareHouseMap/";

        #endregion

        #region CatalogPrinting

        public const string GetCatalogPrinting = "AuAuctionEventLane/GetCatalogPrinting/";

        public const string GetCatalogPrintingFile = "AuAuctionEventLane/GetFile";

        #endregion

        #region PolicyMember
        public const string GetPolicyMember = "Register/GetPolicyMember";

        #endregion

        #region PayInSlipForm

        public const string GetPayInSlipFormUrl = "Register/GetPayInSlipFormUrl";

        #endregion

        #region OpenURLInApp

        /// <summary>
        /// Same action name as GetPayInSlipFormUrl, but under Web rather than Register.
        /// </summary>
        public const string OpenPayInSlipFormUrl = "Web/GetPayInSlipFormUrl";

        #endregion

        #region Check Version

        public const string GetLastestVersion = "Parameter/GetLastestVersion";

        public const string GetNoticeImage = "Parameter/GetNoticeImage";

        public const string GetNoticeByte = "Parameter/GetNoticeByte";

        public const string GetConfiguration = "Parameter/GetConfiguration";

        #endregion

        #region EmailConfirm

        public const string GetEmailExpiryDateMinutes = "Parameter/GetEmailExpiryDateMinutes";

        #endregion

        #region LiveBid

        public const string GetLiveBidToken = "Account/GetLiveBidToken";

        public const string RegisterAuctionEventFromLiveBid = "AuctionEvent/RegisterAuctionEventFromLiveBid/";

        #endregion

    }

    /// <summary>
    /// Like API, a struct used only for its constants.
    /// </summary>
    public struct ALMDefault
    {
        /// <summary>
        /// These four pieces fit the assembly-qualified type-name form "Namespace.Type, Assembly".
        /// For example, "ALM.ViewModels." + "Login" + "ViewModel" + ", ALM" gives
        /// "ALM.ViewModels.LoginViewModel, ALM", which Type.GetType can resolve when that type
        /// exists in the ALM assembly.
        /// </summary>
        public const string ALMViews = "ALM.Views.";
        public const string ALMViewModels = "ALM.ViewModels.";
        public const string Assembly = ", ALM";
        public const string ViewModel = "ViewModel";

        /// <summary>
        /// Personal and Corporation are string codes, not the booleans IsPersonal and IsCorporation
        /// used on the DTO classes. CompanyCode and CountryCode hold the same value "001" but are
        /// separate constants.
        /// </summary>
        public const string Personal = "1";
        public const string Corporation = "2";
        public const string CompanyCode = "001";
        public const string CountryCode = "001";

        public const string LineImage = "ALM.Images.Line.png";

        /// <summary>
        /// These are ints, so they compare directly with RegisterDTO.ConfirmMethod. Because an int
        /// defaults to 0, a new RegisterDTO starts out equal to SMSConfirm.
        /// </summary>
        public const int SMSConfirm = 0;
        public const int EmailConfirm = 1;

        public const string BtnConfirmAccount = "ConfirmAccount";
        public const string BtnResetOTP = "ResetOTP";


        /// <summary>
        /// Slot numbers 1 to 5, one for each UploadN property of AttachmentsDTO.
        /// </summary>
        public const int Upload1 = 1;
        public const int Upload2 = 2;
        public const int Upload3 = 3;
        public const int Upload4 = 4;
        public const int Upload5 = 5;

        /// <summary>
        /// These base names carry no extension. Joined with TypeFile, "IDCard" becomes
        /// "IDCard.jpg".
        /// </summary>
        public const string IDCardFileName = "IDCard";
        public const string CommitteeIDCardFileName = "CommitteeIDCard";
        public const string HouseHoldFileName = "CensusRegistration";
        public const string CommitteeHouseHoldFileName = "CommitteeCensusRegistration";
        public const string NameChangeFileName = "NameChange";
        public const string MarriedFileName = "MarriageRegistration";
        public const string CertificateCorporationFileName = "CertificateCorporation";
        public const string DocumentPPFileName = "PP20";
        public const string TransfermoneyFileName = "TransferSlip";

        /// <summary>
        /// TypeFile includes the leading dot while Pdf does not, so comparing either with an
        /// extension string needs the dot handled the same way on both sides.
        /// </summary>
        public const string TypeFile = ".jpg";
        /// <summary>
        /// Same value as AuctionStatus.Sold.
        /// </summary>
        public const string CatalogStatusSold = "03";
        /// <summary>
        /// The OAuth 2.0 grant_type value for the resource owner password credentials grant.
        /// </summary>
        public const string grant_type = "password";

        public const string Pdf = "pdf";

        /// <summary>
        /// The Thai polite title placed before a person's name.
        /// </summary>
        public const string Khun = "คุณ";

        /// <summary>
        /// Thailand's international dialling code.
        /// </summary>
        public const string ThaiMobileCode = "+66";

        public const string MobileFirst0 = "0";

        /// <summary>
        /// A decimal, so sizes divide without truncation: 1,572,864 bytes / SizeMegabyte = 1.5,
        /// where integer division would give 1.
        /// </summary>
        public const decimal SizeMegabyte = 1048576M; // 1024 * 1024

		public const string StockAppleCompany = "สต๊อค บ.แอพเพิล";

	}

}

namespace ALM.DTO.Entities.IN
{
    using PRINETOR.Core.Entities;

    /// <summary>
    /// The mapping attribute names a business-layer type and the InProductCategory table.
    /// CompanyCode and ProductCategoryCode both carry EntityKey = true, so the marked key spans the
    /// pair.
    /// </summary>
    [EntityMapping(EntityTypeName = "ALM.BL.Entities.IN.InProductCategory, ALM.BL", TableMapping = "InProductCategory")]
    public class InProductCategory : EntityBase
    {
        [EntityScalarProperty(EntityKey = true)]
        public string CompanyCode { get; set; }

        [EntityScalarProperty(EntityKey = true)]
        public string ProductCategoryCode { get; set; }

        public string ProductCategoryName { get; set; }

        public bool Active { get; set; }

        public string ImageIcon { get; set; }

        /// <summary>
        /// The last four properties carry PersistenceIgnorance, unlike the five above them, so they
        /// are tagged apart from the table-mapped properties.
        /// </summary>
        [EntityScalarProperty(PersistenceIgnorance = true)]
        public string MembershipFeeID { get; set; }

        [EntityScalarProperty(PersistenceIgnorance = true)]
        public decimal MemberFee { get; set; }

        [EntityScalarProperty(PersistenceIgnorance = true)]
        public decimal BuyerFee { get; set; }

        [EntityScalarProperty(PersistenceIgnorance = true)]
        public bool Checks { get; set; }
    }
}

namespace ALM.DTO
{
	/// <summary>
	/// These codes are compared as strings, and ordinary string equality is case-sensitive, so "e"
	/// does not match Expense.
	/// </summary>
	public class RcItemSectionType
	{
		public const string Expense = "E";

		public const string Income = "I";
	}
}

namespace ALM.DTO
{
	public class RcItemKind
	{
		public const string Service = "S";

		public const string Goods = "G";

		public const string Exclusive = "X";
	}
}

namespace ALM.DTO
{
	public class InvoiceStatus
	{
		public const string Complete = "C";
		public const string Normal = "N";
		public const string Surcease = "S";
	}
}

namespace ALM.DTO
{
	/// <summary>
	/// Codes are not unique across members. DocTypeRepair and PaymentNo are both "PR", and
	/// DocTypeReceive and Payment are both "BNR", so a code read back from data cannot be mapped to
	/// a single member name.
	/// </summary>
	public class DocumentTypeCode
	{
		public const string RequestCancelBlackList = "BY03";
		public const string BlackList = "BL";
		public const string BlackListCancel = "BC";
		public const string RequestTransfer = "TS";
		public const string HoldAuctionItem = "HS";
		public const string UnHoldAuctionItem = "SO02";
		public const string RequestCancelMember = "BY01";
		public const string RequestReturnProduct = "SO03";
		public const string Repair = "RP";
		public const string ManagePreDeliveryOrder = "PD";
		public const string ManageTranferOut = "TO";
		public const string ManageTranfer = "TI";
		public const string OtherDocument = "OT";
		public const string CheckProductDocument = "JC01";
		public const string DeliveryFromAuction = "AO";
		public const string Inventory = "IN";
		public const string Invoice = "IV";
		public const string Receipt = "RV";
		public const string TempReceipt = "TR";
		public const string CreditNote = "CN";
		public const string ChangeReceiptName = "FNTS11-01";
		public const string CreditNoteReceipt = "CV";
		public const string CreditNoteReceiptNormal = "CR";
		public const string ReceiptNormal = "BNB";
		public const string CarInspectionRequest = "RQ";
		public const string Payment = "BNR";
		public const string PaymentNo = "PR";

		public const string DocTypeCheck = "PC";
		public const string DocTypeRepair = "PR";
		public const string DocTypeTransfer = "PT";
		public const string DocTypeGoods = "PG";
		public const string DocTypeMarketShare = "PS";
		public const string DocTypeMeedAgent = "PM";
		public const string DocTypeOther = "PO";

		public const string DocTypeReceive = "BNR";
	}
}

namespace ALM.DTO
{
	/// <summary>
	/// Two-digit string codes, so "03" and "3" are different values. ALMDefault.CatalogStatusSold
	/// uses the same "03" as Sold.
	/// </summary>
	public class AuctionStatus
	{				
		public const string Normal = "01";
		public const string Bidding = "02";
		public const string Sold = "03";
		public const string Unsold = "04";
		public const string Hold = "05";
		public const string Pending = "06";
		public const string CancleSold = "07";
		public const string ReturnItem = "08";
		public const string WithholdTheDeposit = "09";
		public const string Redeem = "10";
		public const string Revoke = "11";
		public const string HumanError = "12";
		public const string Other = "13";
	}
}

namespace ALM.DTO
{
    /// <summary>
    /// Each nested class groups the codes for one flag. Letters repeat between groups ("N" is
    /// Normal in most and No in InvoiceFlag), so a value only has meaning together with its group.
    /// Inside this class, the name InvoiceStatus resolves to the nested class rather than
    /// ALM.DTO.InvoiceStatus, although both hold the same three codes.
    /// </summary>
    public class RcInvoiceHeadFlag
	{
		public class AutoInvoiceFlag
		{
			public const string Automatic = "A";

			public const string Manual = "M";
		}

		public class CustomerType
		{
			public const string Buyer = "B";

			public const string Redeemer = "R";

			public const string Seller = "S";
		}

		public class DocSource
		{
			public const string Automatic = "A";

			public const string KeyIn = "K";
		}

		public class InvoiceStatus
		{
			public const string Complete = "C";
			public const string Normal = "N";
			public const string Surcease = "S";
		}

		public class PaidStatus
		{
			public const string Complete = "C";

			public const string Normal = "N";

			public const string Partial = "P";
		}

		public class PrintStatus
		{
			public const string Complete = "C";

			public const string Normal = "N";
		}

		public class EmailStatus
		{
			public const string Complete = "C";

			public const string Normal = "N";

			public const string Surcease = "S";
		}
		public class PostStatus
		{
			public const string Complete = "C";

			public const string Normal = "N";
		}

		public class ReferencedFlag
		{
			//เอกสารที่ถูกอ้างอิง
			public const string Referenced = "R";

			public const string Normal = "N";
		}
		public class InvoiceFlag
		{
			public const string Yes = "Y";

			public const string No = "N";
		}

		public class ReturnSellerFlag
		{
			//เง็นคืนลิสซิ่ง
			public const string Leasing = "L";

			public const string Normal = "N";
		}

		public class NumberCopy
		{
			//ข้อความหลายชั้น สำเนาเล่มที่ 3 สำหรับผู้ซื้อ 
			public const string BuyerCopy = "3";

			//ข้อความหลายชั้น สำเนาเล่มที่ 2 สำหรับผู้ขาย
			public const string SellerCopy = "2";
		}
	}
}

namespace ALM.DTO.Entities.AU
{
    using PRINETOR.Core.Entities;
    using System;

    /// <summary>
    /// Only AuctionEventID carries EntityKey. WebPortalPublishDate is nullable and may be absent,
    /// while AuctionEventDate is a plain DateTime that stays DateTime.MinValue until set.
    /// </summary>
    [EntityMapping(EntityTypeName = "ALM.BL.Entities.AU.AuAuctionEvent, ALM.BL", TableMapping = "AuAuctionEvent")]
    public class AuAuctionEvent : EntityBase
    {
        [EntityScalarProperty(EntityKey = true)]
        public int AuctionEventID { get; set; }

        public string CompanyCode { get; set; }

        public string AuctionSiteCode { get; set; }

        public string AuctionEventCode { get; set; }

        public DateTime? WebPortalPublishDate { get; set; }

        public bool CloseStatus { get; set; }

		public DateTime AuctionEventDate { get; set; }
	}
}

namespace ALM.DTO
{
	public class RunningType
	{
		public const string LiveBidNo = "17";

	}
}

namespace ALM.DTO
{
	public class RunningPrefix
	{
		public const string LiveBidNo = "I";

		public const string ProxyBidNo = "P";

	}
}

namespace ALM.DTO
{
    public class MemberType
    {
        public const string NoData = "0";
		public const string Member = "1";
		public const string NotBember = "2";
    }
}

namespace ALM.DTO
{
    public class SystemCode
	{
		public const string ALM = "ALM";
	}

	public class ProgramCode
	{
		public const string Register = "ALMMT01";
	}
}

namespace ALM.DTO
{
	public class FieldName
	{
		public const string SharePolicy = "SharePolicy";
	}

}

namespace ALM.DTO
{
    /// <summary>
    /// Login is a relative page path with no host, like API.ShareItemLink. ManageALMUserAttachment
    /// is a bare name with no path or extension.
    /// </summary>
    public class BackOffice
    {
        public const string Login = "WebForms/Login.aspx";

        public const string ManageALMUserAttachment = "ManageALMUserAttachment";
	}

    public class TimeFormat
    {
        public const string TwentyFiveHour = "FD";
		public const string TwelveHour = "AP";
    }

	/// <summary>
	/// Same three letters and names as RcInvoiceHeadFlag.PaidStatus.
	/// </summary>
	public class BuyerReceiptAllFlag
    {
        public const string Normal = "N";
        public const string Partial = "P";
        public const string Complete = "C";
    }

    public static class LanguageLabel
    {
        /// <summary>
        /// A single dictionary shared process-wide, empty at start. Reading a missing key with the
        /// indexer throws KeyNotFoundException, while TryGetValue returns false. Add with an
        /// existing key throws ArgumentException, whereas indexer assignment replaces the entry.
        /// The field is not readonly, so the whole dictionary can also be swapped out.
        /// </summary>
        public static Dictionary<string, string> Labels = new Dictionary<string, string>();
    }
}
