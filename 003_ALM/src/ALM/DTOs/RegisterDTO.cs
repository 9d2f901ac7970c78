/*
 * Holds the fields of a user registration or profile-edit form on a change-notifying object. Most
 * property setters store their value and raise a property-changed notification, and a subset also
 * calls OnCascade so a listener can react to that field changing. PrefixID is derived rather than
 * stored from its argument: it copies the personal or corporation prefix according to IsPersonal
 * and IsCorporation. The two prefix setters refresh it each time they are written.
 */
using System.Collections.Generic;
using Newtonsoft.Json;
using PRINETOR.Xamarin.Controls;
using PRINETOR.Xamarin.Utilities;
using ALM.DTO.DTOs;

namespace ALM.DTOs
{
	public class RegisterDTO : ObservableProperty
	{
		/// <summary>
		/// Newtonsoft.Json skips this delegate. By contrast, the public fields MobilePhoneTempEdit
		/// and EmailTempEdit at the end are written out under its default settings.
		/// </summary>
		[JsonIgnore]
		public NotifyCascadeChange OnCascade;

		private bool isInfoEdit;

		/// <summary>
		/// A new instance starts as personal, with both the personal and the corporation sections
		/// visible and isCorporation false.
		/// </summary>
		private bool isPersonal = true;

		private bool isPersonalVisible = true;

		private bool isCorporationVisible = true;

		private bool isCorporation;

		private string profileCode;

		private string userCode;

		private string password;

		private string confirmPassword;

		private string prefixID;

		private string personalPrefixID;

		private string corporationPrefixID;

		private string personalName;

		private string nameTemp;

		private string corporationName;

		private string surName;

		private string address;

		private string countryCode;

		private string provinceID;

		private string districtID;

		private string postCode;

		private string telephone;

		private List<ProductType> productTypeList;

		private string mobilePhone;

		private string email;

		private bool appceptPolicy;

		private int confirmMethod;

		private string confirmInfo;

		private int confirmationID;

		private string oTPReferenceCode;

		private string oTPPassword;

		private bool isChangeEmail;

		private bool isChangeMobilePhone;

		private bool isConsent;

		public bool IsInfoEdit
		{
			get
			{
				return this.isInfoEdit;
			}
			set
			{
				this.isInfoEdit = value;
				base.OnPropertyChanged("IsInfoEdit");
			}
		}

		public bool IsPersonal
		{
			get
			{
				return this.isPersonal;
			}
			set
			{
				this.isPersonal = value;
				base.OnPropertyChanged("IsPersonal");
			}
		}

		public bool IsCorporation
		{
			get
			{
				return this.isCorporation;
			}
			set
			{
				this.isCorporation = value;
				base.OnPropertyChanged("IsCorporation");
			}
		}

		public bool IsPersonalVisible
		{
			get
			{
				return this.isPersonalVisible;
			}
			set
			{
				this.isPersonalVisible = value;
				base.OnPropertyChanged("IsPersonalVisible");
			}
		}

		public bool IsCorporationVisible
		{
			get
			{
				return this.isCorporationVisible;
			}
			set
			{
				this.isCorporationVisible = value;
				base.OnPropertyChanged("IsCorporationVisible");
			}
		}

		public string ProfileCode
		{
			get
			{
				return this.profileCode;
			}
			set
			{
				this.profileCode = value;
				base.OnPropertyChanged("ProfileCode");
			}
		}

		public string UserCode
		{
			get
			{
				return this.userCode;
			}
			set
			{
				this.userCode = value;
				base.OnPropertyChanged("UserCode");
			}
		}

		public string Password
		{
			get
			{
				return this.password;
			}
			set
			{
				this.password = value;
				base.OnPropertyChanged("Password");
			}
		}

		public string ConfirmPassword
		{
			get
			{
				return this.confirmPassword;
			}
			set
			{
				this.confirmPassword = value;
				base.OnPropertyChanged("ConfirmPassword");
			}
		}

		public string PrefixID
		{
			get
			{
				return this.prefixID;
			}
			set
			{
				// The assigned value is ignored. With IsPersonal true, the field takes
				// PersonalPrefixID; otherwise, with IsCorporation true, it takes
				// CorporationPrefixID; otherwise it keeps its previous value. IsPersonal wins when
				// both flags are true, and the notification fires in every case. Setting
				// IsPersonal or IsCorporation does not rerun this, so the prefix follows a switch
				// only after a prefix property is written again.
				if (this.IsPersonal)
				{
					this.prefixID = this.PersonalPrefixID;
				}
				else
				{
					if (this.IsCorporation)
					{
						this.prefixID = this.CorporationPrefixID;
					}
				}
				base.OnPropertyChanged("PrefixID");
			}
		}

		public string PersonalPrefixID
		{
			get
			{
				return this.personalPrefixID;
			}
			set
			{
				// The field must be written before PrefixID is set, because PrefixID reads it back
				// through the getter. With IsPersonal true, setting "A" leaves PrefixID as "A",
				// and swapping these two lines would copy the old value. With IsPersonal false and
				// IsCorporation true, this write leaves PrefixID on the corporation prefix.
				this.personalPrefixID = value;
				this.PrefixID = value;
				base.OnPropertyChanged("PersonalPrefixID");
				if (this.OnCascade != null)
				{
					this.OnCascade("PersonalPrefixID");
				}
			}
		}

		public string CorporationPrefixID
		{
			get
			{
				return this.corporationPrefixID;
			}
			set
			{
				// Same ordering rule as PersonalPrefixID. This value reaches PrefixID only while
				// IsPersonal is false and IsCorporation is true.
				this.corporationPrefixID = value;
				this.PrefixID = value;
				base.OnPropertyChanged("CorporationPrefixID");
				if (this.OnCascade != null)
				{
					this.OnCascade("CorporationPrefixID");
				}
			}
		}

		public string PersonalName
		{
			get
			{
				return this.personalName;
			}
			set
			{
				this.personalName = value;
				base.OnPropertyChanged("PersonalName");
			}
		}

		public string NameTemp
		{
			get
			{
				return this.nameTemp;
			}
			set
			{
				this.nameTemp = value;
				base.OnPropertyChanged("NameTemp");
			}
		}

		public string CorporationName
		{
			get
			{
				return this.corporationName;
			}
			set
			{
				this.corporationName = value;
				base.OnPropertyChanged("CorporationName");
			}
		}

		public string SurName
		{
			get
			{
				return this.surName;
			}
			set
			{
				this.surName = value;
				base.OnPropertyChanged("SurName");
			}
		}

		public string Address
		{
			get
			{
				return this.address;
			}
			set
			{
				this.address = value;
				base.OnPropertyChanged("Address");
			}
		}

		public string CountryCode
		{
			get
			{
				return this.countryCode;
			}
			set
			{
				this.countryCode = value;
				base.OnPropertyChanged("CountryCode");
				if (this.OnCascade != null)
				{
					// The cascade name is the literal "ContryCode", which differs from the
					// "CountryCode" given to OnPropertyChanged, so a cascade handler must test for
					// that exact spelling.
					this.OnCascade("ContryCode");
				}
			}
		}

		public string ProvinceID
		{
			get
			{
				return this.provinceID;
			}
			set
			{
				this.provinceID = value;
				base.OnPropertyChanged("ProvinceID");
				if (this.OnCascade != null)
				{
					// ProvinceID cascades but DistrictID below does not, so a cascade handler sees
					// province changes and not district ones.
					this.OnCascade("ProvinceID");
				}
			}
		}

		public string DistrictID
		{
			get
			{
				return this.districtID;
			}
			set
			{
				this.districtID = value;
				base.OnPropertyChanged("DistrictID");
			}
		}

		public string PostCode
		{
			get
			{
				return this.postCode;
			}
			set
			{
				this.postCode = value;
				base.OnPropertyChanged("PostCode");
			}
		}

		public string Telephone
		{
			get
			{
				return this.telephone;
			}
			set
			{
				this.telephone = value;
				base.OnPropertyChanged("Telephone");
			}
		}

		public List<ProductType> ProductTypeList
		{
			get
			{
				return this.productTypeList;
			}
			set
			{
				this.productTypeList = value;
				base.OnPropertyChanged("ProductTypeList");
			}
		}

		public string MobilePhone
		{
			get
			{
				return this.mobilePhone;
			}
			set
			{
				this.mobilePhone = value;
				base.OnPropertyChanged("MobilePhone");
				if (this.OnCascade != null)
				{
					this.OnCascade("MobilePhone");
				}
			}
		}

		public string Email
		{
			get
			{
				return this.email;
			}
			set
			{
				this.email = value;
				base.OnPropertyChanged("Email");
				if (this.OnCascade != null)
				{
					this.OnCascade("Email");
				}
			}
		}

		public bool AppceptPolicy
		{
			get
			{
				return this.appceptPolicy;
			}
			set
			{
				this.appceptPolicy = value;
				base.OnPropertyChanged("AppceptPolicy");
			}
		}

		public int ConfirmMethod
		{
			get
			{
				return this.confirmMethod;
			}
			set
			{
				// Compared with ALMDefault.SMSConfirm (0) and EmailConfirm (1). The int default of
				// 0 means SMS until changed, and any other int is stored as given.
				this.confirmMethod = value;
				base.OnPropertyChanged("ConfirmMethod");
				if (this.OnCascade != null)
				{
					this.OnCascade("ConfirmMethod");
				}
			}
		}

		public string ConfirmInfo
		{
			get
			{
				return this.confirmInfo;
			}
			set
			{
				this.confirmInfo = value;
				base.OnPropertyChanged("ConfirmInfo");
			}
		}

		/// <summary>
		/// A plain auto-property that, unlike the others, raises no change notification, so a view
		/// bound to it will not refresh when it is written.
		/// </summary>
		public string error { get; set; }

		public int ConfirmationID
		{
			get
			{
				return this.confirmationID;
			}
			set
			{
				this.confirmationID = value;
				base.OnPropertyChanged("ConfirmationID");
			}
		}

		public string OTPReferenceCode
		{
			get
			{
				return this.oTPReferenceCode;
			}
			set
			{
				this.oTPReferenceCode = value;
				base.OnPropertyChanged("OTPReferenceCode");
			}
		}

		public string OTPPassword
		{
			get
			{
				return this.oTPPassword;
			}
			set
			{
				this.oTPPassword = value;
				base.OnPropertyChanged("OTPPassword");
			}
		}

		public bool IsChangeEmail
		{
			get
			{
				return this.isChangeEmail;
			}
			set
			{
				this.isChangeEmail = value;
				base.OnPropertyChanged("IsChangeEmail");
			}
		}

		public bool IsChangeMobilePhone
		{
			get
			{
				return this.isChangeMobilePhone;
			}
			set
			{
				this.isChangeMobilePhone = value;
				base.OnPropertyChanged("IsChangeMobilePhone");
			}
		}

		public bool IsConsent
		{
			get
			{
				return this.isConsent;
			}
			set
			{
				this.isConsent = value;
				base.OnPropertyChanged("IsConsent");
			}
		}

		/// <summary>
		/// Public fields, not properties, so writing them raises no notification. Both start as
		/// empty strings rather than null.
		/// </summary>
		public string MobilePhoneTempEdit = string.Empty;

		public string EmailTempEdit = string.Empty;
	}
}
