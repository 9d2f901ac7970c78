using System;

namespace ALM.DTO
{
    /// <summary>
    /// Placeholder tokens that are substituted into e-mail templates. Each value includes its
    /// square brackets, so a token never appears inside a longer one. For example, "[LINKIMAGE]" is
    /// not a substring of "[LINKIMAGE_PRODUCTCATEGORY]", and "[TOTALPRICE]" is not a substring of
    /// "[TR_TOTALPRICE]", so the order of replacement does not change the result. A token that
    /// dropped its brackets would also match text inside longer tokens. UserCode, Password and
    /// ExpiryDate have the same text as the matching SMSField tokens, so one replacement of each
    /// covers both kinds of template. The values are upper case with underscores, so a
    /// case-sensitive replace needs templates to use exactly this spelling. Every member is const,
    /// which means its value is copied into each calling assembly when that assembly is compiled.
    /// Changing a token therefore needs every caller rebuilt, and the templates that contain it
    /// changed as well.
    /// </summary>
    public struct EmailField
    {
        #region Constant Properties

        /// <summary>
        /// String [NAMEUSER].
        /// </summary>
        public const string NameUser = "[NAMEUSER]";

        /// <summary>
        /// String [NAME].
        /// </summary>
        public const string Name = "[NAME]";

        /// <summary>
        /// String [NAMEENG].
        /// </summary>
        public const string NameEng = "[NAMEENG]";

        /// <summary>
        /// String [EXPIRYDATE].
        /// </summary>
        public const string ExpiryDate = "[EXPIRYDATE]";

        /// <summary>
        /// String [ADDRESS].
        /// </summary>
        public const string Address = "[ADDRESS]";

        /// <summary>
        /// String [TELEPHONE].
        /// </summary>
        public const string Telephone = "[TELEPHONE]";

        /// <summary>
        /// String [MOBILE_PHONE].
        /// </summary>
        public const string MobilePhone = "[MOBILE_PHONE]";
        /// <summary>
        /// String [EMAIL].
        /// </summary>
        public const string Email = "[EMAIL]";

        /// <summary>
        /// String [LINK].
        /// </summary>
        public const string Link = "[LINK]";


        /// <summary>
        /// String [LINKIMAGE].
        /// </summary>
        public const string LinkImage = "[LINKIMAGE]";
        /// <summary>
        /// String [USERCODE].
        /// </summary>
        public const string UserCode = "[USERCODE]";

        /// <summary>
        /// String [PASSWORD].
        /// </summary>
        public const string Password = "[PASSWORD]";

        /// <summary>
        /// String [TR_DETAIL].
        /// </summary>
        public const string TrDetail = "[TR_DETAIL]";
        /// <summary>
        /// String [TR_TOTALPRICE].
        /// </summary>
        public const string TrTotalPrice = "[TR_TOTALPRICE]";
        /// <summary>
        /// String [LINKIMAGE_PRODUCTCATEGORY].
        /// </summary>
        public const string LinkImageProductCategory = "[LINKIMAGE_PRODUCTCATEGORY]";
        /// <summary>
        /// String [CATEGORYNAME].
        /// </summary>
        public const string CategoryName = "[CATEGORYNAME]";
        /// <summary>
        /// String [CATEGORYCODE].
        /// </summary>
        public const string CategoryCode = "[CATEGORYCODE]";
        /// <summary>
        /// String [MEMBERFEE].
        /// </summary>
        public const string Memberfee = "[MEMBERFEE]";
        /// <summary>
        /// String [LINKIMAGE_STATUS1].
        /// </summary>
        public const string LinkImageStatus1 = "[LINKIMAGE_STATUS1]";
        /// <summary>
        /// String [LINKIMAGE_STATUS2].
        /// </summary>
        public const string LinkImageStatus2 = "[LINKIMAGE_STATUS2]";
        /// <summary>
        /// String [PRICEREGISTER].
        /// </summary>
        public const string PriceRegister = "[PRICEREGISTER]";
        /// <summary>
        /// String [PRICEPAYMENT].
        /// </summary>
        public const string PricePayment = "[PRICEPAYMENT]";
        /// <summary>
        /// String [EMAILFROM].
        /// </summary>
        public const string EmailFrom = "[EMAILFROM]";
        /// <summary>
        /// String [EMAILTO].
        /// </summary>
        public const string EmailTo = "[EMAILTO]";
        /// <summary>
        /// String [EMAILTIME].
        /// </summary>
        public const string EmailTime = "[EMAILTIME]";
        /// <summary>
        /// String [ORIGINAL].
        /// </summary>
        public const string Original = "[ORIGINAL]";
        /// <summary>
        /// String [ERROR].
        /// </summary>
        public const string Error = "[ERROR]";
        /// <summary>
        /// String [TOTALPRICE].
        /// </summary>
        public const string TotalPrice = "[TOTALPRICE]";
        /// <summary>
        /// String [RECEIVERTELNO].
        /// </summary>
        public const string ReceiverTelNo = "[RECEIVERTELNO]";
        /// <summary>
        /// String [SMSTIME].
        /// </summary>
        public const string SMSTime = "[SMSTIME]";

        /// <summary>
        /// String [SEQ].
        /// </summary>
        public const string Sequence = "[SEQ]";
        /// <summary>
        /// String [JOBNAME].
        /// </summary>
        public const string Jobname = "[JOBNAME]";
        #endregion
    }
}
