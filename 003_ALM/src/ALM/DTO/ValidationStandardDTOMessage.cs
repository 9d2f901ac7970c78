using System;
using System.Linq;
using XLabs.Ioc;

namespace ALM.DTO
{
    public struct ValidationStandardDTOMessage
    {
        #region Constant Properties

        /// <summary>
        /// · Maximum data of Edit Text is {0} character
        /// </summary>
        public const string StringLengthValidator = @"ALL010${2}${1}|{1}|{3:###,###,###,###,##0}|{5:###,###,###,###,##0}";

        /// <summary>
        /// · Please Input {0}.
        /// </summary>
        public const string NotNullValidator = @"ALL011${2}${1}|{1}";

        /// <summary>
        /// · {0} Value should be from {2} to {4}.
        /// </summary>
        public const string RangeValidator = @"ALL012${2}${1}|{1}|{3}|{5}";

        /// <summary>
        /// DTO Range validation (interval)
        /// </summary>
        public const string RangeIntegerValidator = @"ALL012${2}${1}|{1}|{3:###,###,###,###,##0}|{5:###,###,###,###,##0}";
        /// <summary>
        /// DTO Range validation (interval) 2 decimal
        /// </summary>
        public const string RangeDecimal2Validator = @"ALL012${2}${1}|{1}|{3:###,###,###,###,##0.00}|{5:###,###,###,###,##0.00}";
        /// <summary>
        /// DTO Range validation (interval) 3 decimal
        /// </summary>
        public const string RangeDecimal3Validator = @"ALL012${2}${1}|{1}|{3:###,###,###,###,##0.000}|{5:###,###,###,###,##0.000}";
        /// <summary>
        /// DTO Range validation (interval) 4 decimal
        /// </summary>

        public const string RangeDecimal4Validator = @"ALL012${2}${1}|{1}|{3:###,###,###,###,##0.0000}|{5:###,###,###,###,##0.0000}";
        /// <summary>
        /// DTO Range validation (interval) 5 decimal
        /// </summary>
        public const string RangeDecimal5Validator = @"ALL012${2}${1}|{1}|{3:###,###,###,###,##0.00000}|{5:###,###,###,###,##0.00000}";
        /// <summary>
        /// DTO Range validation (interval) 6 decimal
        /// </summary>
        public const string RangeDecimal6Validator = @"ALL012${2}${1}|{1}|{3:###,###,###,###,##0.000000}|{5:###,###,###,###,##0.000000}";

        /// <summary>
        /// · Please select {0}.
        /// </summary>
        public const string PleaseSelectRequiredField = @"ALL017${2}${1}|{1}";

        /// <summary>
        /// · Please input {0}.
        /// </summary>
        public const string PleaseInputRequiredField = @"ALL039${2}${1}|{1}";

        /// <summary>
        /// · Input {0} from should be smaller than to.
        /// </summary>
        public const string ErrorFromTo = @"ALL042|{0}";

        /// <summary>
        /// · Please Input data based on {0}.
        /// </summary>
        public const string CodeBehindNotNullValidator = @"ALL011|{0}";

        /// <summary>
        /// · {0} must be {1} format.
        /// </summary>
        public const string DataTypeMustBe = @"ALL070|{0}|{1}";

        /// <summary>
        /// · Input Date more than once.
        /// </summary>
        public const string DupMoredate = @"ALL044";

        /// <summary>
        /// · Error In Line No {0}.
        /// </summary>
        public const string ImportExcelValidationError = @"WP038|{0}";

        /// <summary>
        /// · Missing mandatory {0}  in report file.
        /// </summary>
        public const string ReportCodeMissing = @"ALL065|{0}";

        /// <summary>
        /// · Destination location is duplicated with source location. Please select another destination location.
        /// </summary>
        public const string SourceAndDestinationDuplicate = @"JC016";

        /// <summary>
        /// · Please specify the container for transportation.
        /// </summary>
        public const string MustSpecifyTransportTable = @"IN052";

        /// <summary>
        /// · [TABLE_NAME] [FIELD_NAME] is out of opening period.
        /// </summary>
        public const string OutOfOpeningPeriod = @"IN026$[TABLE_NAME]$[FIELD_NAME]|[FIELD_NAME]";
        #region Duplicate validation

        /// <summary>
        /// DTO Duplicate validation (Compare with that new record in page even not save yet)
        /// </summary>
        public const string DuplicateInputData = @"ALL009";

        /// <summary>
        /// DTO Duplicate validation (Compare with that new record in page even not save yet) {0} is parameter for Combine text
        /// </summary>
        public const string DuplicateInputDataSelfValidate = @"ALL009|{0}";

        /// <summary>
        /// · Duplicate input [TABLE_NAME] [FIELD_NAME].
        /// </summary>
        public const string DuplicateInputDataSpecificField = @"ALL009$[TABLE_NAME]$[FIELD_NAME]|[FIELD_NAME]";

        /// <summary>
        /// · Duplicate input data
        /// </summary>
        public const string DupInputData = @"ALL0099";

        /// <summary>
        /// · Duplicate input data (Params is {0})
        /// </summary>
        public const string DupInputDataSelfValidate = @"ALL0099|{0}";

        /// <summary>
        /// · Duplicate input [TABLE_NAME] [FIELD_NAME].
        /// </summary>
        public const string DupInputDataSpecificField = @"ALL0099$[TABLE_NAME]$[FIELD_NAME]|[FIELD_NAME]";
        #endregion

        /// <summary>
        /// · {0} can not be deleted because [TABLE_NAME] [FIELD_NAME] is in use.
        /// </summary>
        public const string CannotDeleteDataSpecificField = @"ALL055$[TABLE_NAME]$[FIELD_NAME]|[FIELD_NAME]|{0}";

        /// <summary>
        ///  {0} isn't exist.
        /// </summary>
        public const string DataNotExits = @"ALL026$[TABLE_NAME]$[FIELD_NAME]|[FIELD_NAME]";

        /// <summary>
        ///  · Please input {0}, that more than today.
        /// </summary>
        public const string MoreThanToday = @"ALL018|{1}";

        /// <summary>
        /// · [FIELD_NAME] can't be less than today.
        /// </summary>
        public const string EqualOrMoreThanToday = @"ALL023$[TABLE_NAME]$[FIELD_NAME]|[FIELD_NAME]";

        /// <summary>
        /// · [FIELD_NAME] is Duplicate .
        /// </summary>
        public const string DuplicateYear = @"DB003$[TABLE_NAME]$[FIELD_NAME]|[FIELD_NAME]";

        /// <summary>
        /// · Please input {0}, that must not begin less than {1} .
        /// </summary>
        public const string MoreThanDate = @"ALL020|{1}|{2}";

        /// <summary>
        /// · [FromDate] can't be less [ToDate].
        /// </summary>
        public const string EqualOrMoreThanDate = @"ALL021|{1}|{2}";

        /// <summary>
        /// · [Year] can't be less [ToYear].
        /// </summary>
        public const string MoreThanYear = @"ALL022|{1}|{2}";

        /// <summary>
        /// ถ้ารหัสผ่านเก่าตรงกันแต่รหัสผ่านใหม่ ไม่ตรงกับยืนยันรหัสผ่าน ให้เตือนข้อความนี้
        /// Password must be the same as confirm Password
        /// </summary>
        public const string PasswordNotMatch = @"SU009";

        /// <summary>
        /// ถ้ารหัสผ่านใหม่ และ ยืนยันรหัสผ่านไม่ตรงกัน ให้เตือนข้อความนี้
        /// New Password must be the same as Confrim Password
        /// </summary>
        public const string PasswordNotMatchConfirmPassword = @"SU004";

        /// <summary>
        ///  not use a password that is used repeatedly
        /// </summary>
        public const string UseDuplicatePassword = @"SU003";

        /// <summary>
        ///  not use a new password and password confirmation mismatch 
        /// </summary>
        public const string NewPasswordNotMatchConfirmPassword = @"SU003";

        /// <summary>
        /// Old password and New password are Duplicated .
        /// </summary>
        public const string OldPasswordAndNewPasswordIsDuplicate = @"SU010";

        /// <summary>
        /// If information null.
        /// </summary>
        public const string InformationIsNull = @"WP003";

        /// <summary>
        /// Length of Password must be minimum {0} characters  [Hypehn using to split param]
        /// </summary>
        public const string PasswordMaxError = @"SU010|{0}";
        /// <summary>
        /// Password Must Be {0} Characters?
        /// </summary>
        public const string PasswordMinError = @"SU011|{0}";
        /// <summary>
        /// Password Must Contain Use At Least One Upper Case Character.
        /// </summary>
        public const string PasswordUpperCase = @"ALM003";
        /// <summary>
        /// Password Must Contain Use At Least One lower Case Character.
        /// </summary>
        public const string PasswordLowerCase = @"ALM004";
        /// <summary>
        /// Password Must Contain Use one number 0-9
        /// </summary>
        public const string PasswordNumberic = @"ALM005";
        /// <summary>
        /// Allow Only these characters@#$%&amp;*+-=?!.,_$&gt;^.
        /// </summary>
        public const string PasswordSpecial = @"ALM006";
        /// <summary>
        /// Password Must Contain Use At Least One {0} Character
        /// Params 1 = {0} {Upper,Lower,Numberic,Special}
        /// </summary>
        public const string PasswordMustContain = @"ALM012";
        /// <summary>
        /// Password Policy Is Null.
        /// </summary>
        public const string PasswordPolicyIsNull = @"SU016";
        /// <summary>
        /// Can Not Delete Item ( {0} - {1}) Because This Is In Use.
        ///  {0} = Param Parameter Code  {1} = Param Parameter Description
        /// </summary>
        public const string CanNotDeleteItem = @"SU007|{0}";

        /// <summary>
        ///  {0} isn't exist.
        /// </summary>
        public const string DataNotFound = @"ALL026|{0}";

        /// <summary>
        ///  Please input {0}.
        /// </summary>
        public const string PleaseInput = @"ALL039|{0}";

        /// <summary>
        ///  Please select {0}.
        /// </summary>
        public const string PleaseSelect = @"ALL040|{0}";

        /// <summary>
        ///  Please input {0}
        /// </summary>
        public const string PleaseInputSpecificField = @"ALL039${0}${1}|{1}";

        /// <summary>
        /// · Maximum score must be greater than minimum score.
        /// </summary>
        public const string MaxScoreMustMoreThanMinScore = @"IN008";

        /// <summary>
        ///  · This item already exists.
        /// </summary>
        public const string Overlap = @"IN009";

        /// <summary>
        /// · Lot number is not existed.
        /// </summary>
        public const string ItemNotExist = @"IN013";

        /// <summary>
        /// · Please input confiscation person .
        /// </summary>
        public const string ConfiscationPersonExist = @"IN014";

        /// <summary>
        /// · Please input confiscation team .
        /// </summary>
        public const string ConfiscationTeamExist = @"IN015";

        /// <summary>
        /// This ID Card No does not exists in the database.
        /// </summary>
        public const string EmployeeExist = @"IN016";

        /// <summary>
        ///  This Buyer does not exists in the database.
        /// </summary>
        public const string BuyerExist = @"IN018";

        /// <summary>
        /// · This lot numer was used in release data.
        /// </summary>
        public const string ItemWasRef = @"IN035";

        /// <summary>
        /// · This item is used in SO, it can not be deleted.
        /// </summary>
        public const string ItemWasRefSo = @"IN058";

        /// <summary>
        ///  Duplicate LOV.
        /// </summary>
        public const string duplicateLOV = @"ALL036";

        /// <summary>
        /// this {0} key is associated with other warehouse, please try to use entering other location record for this data.
        /// </summary>
        public const string FoundKeyInWarehouse = @"IN021|{0}";

        /// <summary>
        /// this {0} key is not associated with any warehouse.
        /// </summary>
        public const string NotFoundKeyInWarehouse = @"IN022|{0}";

        /// <summary>
        /// This user does not exist in the system or not have permission
        /// </summary>
        public const string UserNotExist = @"IN023";

        /// <summary>
        /// · Validate Rang of Price Hammer Price and Starting Price
        /// </summary>
        public const string RangOfPrice = @"SO024";

        /// <summary>
        /// · เหลือกราคาอย่างน้อย 1 รายการ
        /// </summary>
        public const string CheckPrices = @"SO023";

        /// <summary>
        /// · Please input Account/รหัสบัญชี
        /// </summary>
        public const string CheckAccount = @"BY005";

        /// <summary>
        /// · Please input First Name/ชื่อ
        /// </summary>
        public const string CheckFirstName = @"BY006";

        /// <summary>
        /// · Please input Last Name/นามสกุล
        /// </summary>
        public const string CheckLastName = @"BY007";

        /// <summary>
        /// · Please input Password/รหัสผ่าน
        /// </summary>
        public const string CheckPassword = @"BY008";

        /// <summary>
        /// · Please input Confirm Password/ยืนยันรหัสผ่าน
        /// </summary>
        public const string CheckComfirmPassword = @"BY009";

        /// <summary>
        /// · Please input Membership Fee
        /// </summary>
        public const string CheckMemberFree = @"BY010";

        /// <summary>
        /// · Please select at least 1 Category/เลือก Category อย่างน้อย1รายการ
        /// </summary>
        public const string CheckSelectProductCategory = @"BY014";

        /// <summary>
        /// · Wrong Email Format.
        /// </summary>
        public const string WrongEmailFormat = @"ALL029";

        /// <summary>
        /// Please Release all lines before Confirm.
        /// </summary>
        public const string AllItemsMustBeReleaseBeforeConfirm = @"IN043";

        /// <summary>
        /// Document Confirmed.
        /// </summary>
        public const string ConfirmAlready = @"IN056";

        /// <summary>
        /// Incorrect date format.
        /// </summary>
        public const string CheckFormatDate = @"ALL046";

        /// <summary>
        /// Duplicate Data.
        /// </summary>
        public const string Duplicate = @"DB003";

        /// <summary>
        /// Username Can Use
        /// </summary>
        public const string UsernameCanUse = @"ALM013";

        /// <summary>
        /// Duplicate Bid Number.
        /// </summary>
        public const string DuplicateBidnumber = @"BY001";
        #endregion
    }
}
