/*
 * Holds up to five attachment slots on a change-notifying object. Each slot has raw bytes, an
 * extension string and two flags, and the object also carries IsPersonal and IsCorporation
 * switches. Every property setter stores its value and then raises a property-changed notification
 * named after the property. Only the five byte-array setters also call OnCascade with that same
 * name, so a listener can react to a file being replaced. The slot numbers line up with
 * ALMDefault.Upload1 to Upload5.
 */
using PRINETOR.Xamarin.Utilities;
using PRINETOR.Xamarin.Controls;
using Newtonsoft.Json;

namespace ALM.DTO.DTOs
{
    public class AttachmentsDTO : ObservableProperty
    {
        /// <summary>
        /// Newtonsoft.Json skips this delegate when serializing. Under its default settings the
        /// byte arrays are written as base64 strings.
        /// </summary>
        [JsonIgnore]
        public NotifyCascadeChange OnCascade;

		private byte[] upload1;

		private byte[] upload2;

		private byte[] upload3;

		private byte[] upload4;

		private byte[] upload5;

		private string upload1Extension;

		private string upload2Extension;

		private string upload3Extension;

		private string upload4Extension;

		private string upload5Extension;

		/// <summary>
		/// All five confirm flags start true and all five change flags start false, so a new
		/// instance reports every slot as confirmed and unchanged until a caller sets otherwise.
		/// </summary>
		private bool isConfirmUpload1 = true;

		private bool isConfirmUpload2 = true;

		private bool isConfirmUpload3 = true;

		private bool isConfirmUpload4 = true;

		private bool isConfirmUpload5 = true;

		private bool isChageUpload1 = false;

		private bool isChageUpload2 = false;

		private bool isChageUpload3 = false;

		private bool isChageUpload4 = false;

		private bool isChageUpload5 = false;

		private bool isPersonal = false;

		private bool isCorporation = false;

		public byte[] Upload1
		{
			get
			{
				return this.upload1;
			}
			set
			{
				// The field is written before the notification and the cascade call, so handlers
				// reading Upload1 see the new bytes. Assigning null, or the same array again,
				// still raises both, since nothing compares old and new.
				this.upload1 = value;
				base.OnPropertyChanged("Upload1");
				// With no handler attached, only PropertyChanged fires.
				if (this.OnCascade != null)
				{
					this.OnCascade("Upload1");
				}
			}
		}

		public byte[] Upload2
		{
			get
			{
				return this.upload2;
			}
			set
			{
				this.upload2 = value;
				base.OnPropertyChanged("Upload2");
				if (this.OnCascade != null)
				{
					this.OnCascade("Upload2");
				}
			}
		}

		public byte[] Upload3
		{
			get
			{
				return this.upload3;
			}
			set
			{
				this.upload3 = value;
				base.OnPropertyChanged("Upload3");
				if (this.OnCascade != null)
				{
					this.OnCascade("Upload3");
				}
			}
		}

		public byte[] Upload4
		{
			get
			{
				return this.upload4;
			}
			set
			{
				this.upload4 = value;
				base.OnPropertyChanged("Upload4");
				if (this.OnCascade != null)
				{
					this.OnCascade("Upload4");
				}
			}
		}

		public byte[] Upload5
		{
			get
			{
				return this.upload5;
			}
			set
			{
				this.upload5 = value;
				base.OnPropertyChanged("Upload5");
				if (this.OnCascade != null)
				{
					this.OnCascade("Upload5");
				}
			}
		}

		/// <summary>
		/// Extension setters notify but never cascade. If a caller sets Upload1 and then
		/// Upload1Extension, the cascade handler runs while the extension still holds its old
		/// value.
		/// </summary>
		public string Upload1Extension
		{
			get
			{
				return this.upload1Extension;
			}
			set
			{
				this.upload1Extension = value;
				base.OnPropertyChanged("Upload1Extension");
			}
		}

		public string Upload2Extension
		{
			get
			{
				return this.upload2Extension;
			}
			set
			{
				this.upload2Extension = value;
				base.OnPropertyChanged("Upload2Extension");
			}
		}

		public string Upload3Extension
		{
			get
			{
				return this.upload3Extension;
			}
			set
			{
				this.upload3Extension = value;
				base.OnPropertyChanged("Upload3Extension");
			}
		}

		public string Upload4Extension
		{
			get
			{
				return this.upload4Extension;
			}
			set
			{
				this.upload4Extension = value;
				base.OnPropertyChanged("Upload4Extension");
			}
		}

		public string Upload5Extension
		{
			get
			{
				return this.upload5Extension;
			}
			set
			{
				this.upload5Extension = value;
				base.OnPropertyChanged("Upload5Extension");
			}
		}

		public bool IsConfirmUpload1
        {
			get
			{
				return this.isConfirmUpload1;
			}
			set
			{
				this.isConfirmUpload1 = value;
				base.OnPropertyChanged("IsConfirmUpload1");
			}
		}

		public bool IsConfirmUpload2
		{
			get
			{
				return this.isConfirmUpload2;
			}
			set
			{
				this.isConfirmUpload2 = value;
				base.OnPropertyChanged("IsConfirmUpload2");
			}
		}

		public bool IsConfirmUpload3
		{
			get
			{
				return this.isConfirmUpload3;
			}
			set
			{
				this.isConfirmUpload3 = value;
				base.OnPropertyChanged("IsConfirmUpload3");
			}
		}

		public bool IsConfirmUpload4
		{
			get
			{
				return this.isConfirmUpload4;
			}
			set
			{
				this.isConfirmUpload4 = value;
				base.OnPropertyChanged("IsConfirmUpload4");
			}
		}

		public bool IsConfirmUpload5
		{
			get
			{
				return this.isConfirmUpload5;
			}
			set
			{
				this.isConfirmUpload5 = value;
				base.OnPropertyChanged("IsConfirmUpload5");
			}
		}

		/// <summary>
		/// These flags are plain stored booleans. Nothing here sets them when an UploadN property
		/// changes, so keeping them in step with the bytes is up to the caller.
		/// </summary>
		public bool IsChageUpload1
		{
			get
			{
				return this.isChageUpload1;
			}
			set
			{
				this.isChageUpload1 = value;
				base.OnPropertyChanged("IsChageUpload1");
			}
		}

		public bool IsChageUpload2
		{
			get
			{
				return this.isChageUpload2;
			}
			set
			{
				this.isChageUpload2 = value;
				base.OnPropertyChanged("IsChageUpload2");
			}
		}

		public bool IsChageUpload3
		{
			get
			{
				return this.isChageUpload3;
			}
			set
			{
				this.isChageUpload3 = value;
				base.OnPropertyChanged("IsChageUpload3");
			}
		}

		public bool IsChageUpload4
		{
			get
			{
				return this.isChageUpload4;
			}
			set
			{
				this.isChageUpload4 = value;
				base.OnPropertyChanged("IsChageUpload4");
			}
		}

		public bool IsChageUpload5
		{
			get
			{
				return this.isChageUpload5;
			}
			set
			{
				this.isChageUpload5 = value;
				base.OnPropertyChanged("IsChageUpload5");
			}
		}

		/// <summary>
		/// IsPersonal and IsCorporation are set independently. Neither setter clears the other, so
		/// both can be true, or both false, at once.
		/// </summary>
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
	}
}
