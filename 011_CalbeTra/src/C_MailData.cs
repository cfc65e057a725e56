/*
 * Represents one outgoing message with recipients, plain body or HTML view and attachment paths,
 * and validates it before sending; C_MailChecking supplies the address checks used here and by the
 * mail configuration. Address fields may hold several addresses separated by semicolons:
 * ValidEmailAddress splits and trims them, checks each with MailAddress parsing and then with
 * stricter regular expressions, and returns the accepted ones without duplicates, while
 * CheckEmailAddres turns that into a pass/fail answer plus the rejected entries. Attachment paths
 * are filtered against the file system when added and checked again in ValidData, so a file
 * deleted in between is reported.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Mail;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.Json;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace CalbeTra
{
	/// <summary>
	/// Die Basisklasse enthält die Eigenschaften und die Methoden der E-Mail Daten
	/// </summary>
	/// <remarks></remarks>
    public class C_MailData : C_ValidData
    {
        #region Delegates
        /// <summary>
        /// Callback signature that receives a message and returns a boolean.
        /// </summary>
        public delegate bool BeforeSendvalidation(C_MailData data);
        #endregion

        #region "Private variablen"
        string _id;
        string _tag;
        string _Subject;
		string _To;
		string _From;
		string _Bcc;
		string _Cc;
		string _Body;
		/// <summary>
		/// HTML source set through SetBodyHTML; CopyValues prefers it over MailBody when rebuilding
		/// the HTML view.
		/// </summary>
		string _BodyHTML;
		bool _IsUrgent;
		string _MailEmlFilePath;
		List<string> _Attachments;
		/// <summary>
		/// Null until an HTML view is assigned; its presence alone decides IsBodyView.
		/// </summary>
		AlternateView _BodyView;
		#endregion
		#region "Public Methode"
		/// <summary>
		/// Only the recipient is taken here; the attachment list starts empty so AddAttachemnt and
		/// ValidData can use it without a null check.
		/// </summary>
		public C_MailData(string pAdrMailTo)
        {
            this._Attachments = new List<string>();
            this._BodyView = null;
            this._To = pAdrMailTo;
        }
        #endregion
        #region "Public Properties"

        /// <summary>
        /// Aktuelle Betreff
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        public string MailSubject
        {
            get
            {
                return this._Subject;
            }

            set
            {
                this._Subject = value;
            }
        }

        /// <summary>
        /// Cc-Adresse
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        public string MailCC
        {
            get
            {
                return this._Cc;
            }

            set
            {
                this._Cc = value;
            }
        }

        /// <summary>
        /// E-Mail-Empfänger
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        public string MailTo
        {
            get
            {
                return this._To;
            }

            set
            {
                this._To = value;
            }
        }

        /// <summary>
        /// Bcc-Adresse
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        public string MailBCC
        {
            get
            {
                return this._Bcc;
            }

            set
            {
                this._Bcc = value;
            }
        }

        /// <summary>
        /// Eigene E-Mail-Adresse
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        public string MailFrom
        {
            get
            {
                return this._From;
            }

            set
            {
                this._From = value;
            }
        }

        /// <summary>
        /// Mail-Inhalt als HTML-View
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        public AlternateView MailBodyView
        {
            get
            {
                return this._BodyView;
            }

            set
            {
                this._BodyView = value;
            }
        }

        /// <summary>
        /// Eine Eilmail
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        public bool IsUrgent
        {
            get
            {
                return this._IsUrgent;
            }

            set
            {
                this._IsUrgent = value;
            }
        }
        /// <summary>
        /// Eindeutige ID
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        public string ID
        {
            get
            {
                return this._id;
            }

            set
            {
                this._id = value;
            }
        }

        /// <summary>
        /// Kundenspezifische Zusatzinformation
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        public string Tag
        {
            get
            {
                return this._tag;
            }

            set
            {
                this._tag = value;
            }
        }

        public void ConvertBodyToView(string pContentHTML)
        {
            // Replaces any earlier view with a UTF-8 text/html view of the given markup; it
            // changes neither MailBody nor the stored HTML source.
            this._BodyView = AlternateView.CreateAlternateViewFromString(pContentHTML, Encoding.UTF8, "text/html");
        }

        /// <summary>
        /// Mail-Inhalt
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        public string MailBody
        {
            get
            {
                return this._Body;
            }

            set
            {
                this._Body = value;
            }
        }

        /// <summary>
        /// Anhang
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        public List<string> MailAttachment
        {
            get
            {
                return this._Attachments;
            }

            set
            {
                this._Attachments = value;
            }
        }
        public string MailEmlFilePath
        {
            get
            {
                return this._MailEmlFilePath;
            }
            set
            {
                this._MailEmlFilePath = value;
            }
        }
        #endregion
        #region "Public Methode inherit"
        /// <summary>
        /// Dateianhänge hinzufügen (mehrere Pfade getrennt mit ";"), nur vorhandene Dateien werden übernommen
        /// </summary>
        /// <param name="pFilePath"></param>
        /// <remarks></remarks>
        public void AddAttachemnt(string pFilePath)
        {
            // Strings.Len returns 0 for null as well as for an empty string, so both are ignored.
            if (Strings.Len(pFilePath) == 0)
                return;
            // Each part is used without trimming and a missing file is dropped silently; e.g.
            // "a.pdf;gone.pdf" with only a.pdf on disk adds just a.pdf. Adding the same path twice
            // keeps both entries.
            string[] MyFiles = Strings.Split(pFilePath, ";");
            int I = 0;
            for (I = 0; I < MyFiles.Length; I++)
            {
                if (File.Exists(MyFiles[I]))
                {
                    this._Attachments.Add(MyFiles[I]);
                }
            }
        }

        /// <summary>
        ///  Wenn dieser Wert = True ist, so wird die Mailkörper als HTML-View behandelt
        /// </summary>
        public bool IsBodyView
        {
            get
            {
                return this._BodyView is not null;
            }
        }
        /// <summary>
        /// Eine Kopie von dieser Instanz erzeugten
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        public C_MailData CopyValues()
        {
            // The copy gets its own attachment list through the constructor, so later changes to
            // either list do not affect the other.
            var MyData = new C_MailData(this.MailTo);
            MyData.MailSubject = this.MailSubject;
            MyData.MailFrom = this.MailFrom;
            MyData.MailBCC = this.MailBCC;
            MyData.MailCC = this.MailCC;
            MyData.MailBody = this.MailBody;
            MyData.ID = this.ID;
            MyData.Tag = this.Tag;
            MyData.IsUrgent = this.IsUrgent;

            // The view object is not shared: a new one is built from the stored HTML source if
            // present, otherwise from the plain MailBody text, so a view assigned directly via
            // MailBodyView is not reproduced as such.
            if (this.IsBodyView)
            {
                if (Strings.Len(this._BodyHTML) > 0)
                {
                    MyData.SetBodyHTML(this._BodyHTML);
                    MyData.ConvertBodyToView(this._BodyHTML);
                }
                else
                {
                    MyData.ConvertBodyToView(this.MailBody);
                }
            }

            int I = 0;
            for (I = 0; I <= this.MailAttachment.Count - 1; I++)
            {
                // Goes through AddAttachemnt, so attachments whose file no longer exists are not
                // copied.
                MyData.AddAttachemnt(this.MailAttachment[I]);
            }

            MyData.MailEmlFilePath = this.MailEmlFilePath;
            return MyData;
        }

        public void SetBodyHTML(string strXMLValue)
        {
            this._BodyHTML = strXMLValue;
        }

        #endregion

        #region Validierung
        /// <summary>
        /// The error list is cleared first, so each call reports only the errors it finds.
        /// </summary>
        public override bool ValidData()
        {
            this.CleaErrors();

            // Gültige E-Mail-Adresse
            if (Strings.Len(this.MailTo) == 0)
            {
                this.AddErrorMsg("E-Mail-Empfänger ist nicht vorhanden.");
            }
            else
            {
                var pErrorMsg = "";
                if (!C_MailChecking.CheckEmailAddres(this.MailTo, ref pErrorMsg))
                {
                    this.AddErrorMsg("E-Mail-Empfänger ist ungültig. [" + pErrorMsg + "]");
                }
            }

            // BCC, CC and sender are optional; each is validated only when non-empty and may
            // itself hold a semicolon-separated list.
            if (Strings.Len(this.MailBCC) > 0)
            {
                var pErrorMsg = "";
                if (!C_MailChecking.CheckEmailAddres(this.MailBCC, ref pErrorMsg))
                {
                    this.AddErrorMsg("MailAddressBcc ist ungültig. [" + pErrorMsg + "]");
                }
            }

            if (Strings.Len(this.MailCC) > 0)
            {
                var pErrorMsg = "";
                if (!C_MailChecking.CheckEmailAddres(this.MailCC, ref pErrorMsg))

                {
                    this.AddErrorMsg("MailAddressCc ist ungültig. [" + pErrorMsg + "]");
                }
            }

            if (Strings.Len(this.MailFrom) > 0)
            {
                var pErrorMsg = "";
                if (!C_MailChecking.CheckEmailAddres(this.MailFrom, ref pErrorMsg))
                {
                    this.AddErrorMsg("MailAddressFrom ist ungültig. [" + pErrorMsg + "]");
                }
            }

            // Anhang ist vorhanden
            int I = 0;
            // Existence is checked again here, since files can be removed after AddAttachemnt
            // accepted them.
            for (I = 0; I <= this.MailAttachment.Count - 1; I++)
            {
                if (!File.Exists(this.MailAttachment[I]))
                {
                    this.AddErrorMsg("Anhangdatei wurde nicht gefunden. [" + this.MailAttachment[I] + "]");
                }
            }

            return this.IsValid;
        }
        #endregion
    }


    [StandardModule]
    public sealed class C_MailChecking
    {
        /// <summary>
        /// pInvalidMailsByRef is reset first and then collects every rejected entry,
        /// comma-separated, while the return value lists the accepted ones separated by semicolons.
        /// </summary>
        public static string ValidEmailAddress(string pEmail, [Optional, DefaultParameterValue("")] ref string pInvalidMailsByRef)
		{
			pInvalidMailsByRef = "";

			string pTemp = "";
			List<string> MyArrTrue = new List<string>();
			// Mehrere Adressen (Getrennt mit ";")
			int I = 0;
			string[] MyAdr = Strings.Split(pEmail, ";");

			for (I = 0; I <= MyAdr.Length - 1; I++)
			{
				string MyItem = Strings.Trim(MyAdr[I]);
				if (Strings.Len(MyItem) > 0)
				{
					try
					{
						// Prüfung auf die adr@adr2.com ist gültig
						var l = new System.Net.Mail.MailAddress(MyItem);
						// MailAddress parsing throws on a malformed entry, which the catch below
						// records as invalid; an entry that parses still has to pass
						// EmailValidationAdvanced.
						if (!EmailValidationAdvanced(MyItem))
						{
							pInvalidMailsByRef += (Strings.Len(pInvalidMailsByRef) == 0 ? "" : ",") + MyItem;
							continue;
						}
						MyArrTrue.Add(MyItem);
						pTemp += (Strings.Len(pTemp) == 0 ? "" : ";") + MyItem;
					}
					catch (Exception ex)
					{
						// Ungültige Adressformat
						pInvalidMailsByRef += (Strings.Len(pInvalidMailsByRef) == 0 ? "" : ",") + MyItem;
					}
				}
			}
			// Bereinigung der Empfängerliste, Duplikate sind zu entfernen

			MyArrTrue = MyArrTrue.Distinct().ToList();

			pTemp = "";
			for (I = 0; I <= MyArrTrue.Count - 1; I++)
			{
				pTemp += (Strings.Len(pTemp) == 0 ? "" : ";") + MyArrTrue[I];
			}

			return pTemp;
		}
        /// <summary>
        /// Eine E-Mail-Adresse prüfen
        /// </summary>
        /// <param name="pEmailAdr"></param>
        /// <param name="pErrorMsg"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        public static bool CheckEmailAddres(string pEmailAdr, [Optional, DefaultParameterValue("")] ref string pErrorMsg)
        {
			string pInvalidAdrStr = ValidEmailAddress(pEmailAdr, ref pErrorMsg);

            // Passes only when nothing was rejected and at least one address was accepted, so an
            // empty or separator-only string such as ";" fails with an empty error message.
            return Operators.CompareString(pErrorMsg, "", false) == 0 & Operators.CompareString(pInvalidAdrStr, "", false) != 0;
        }
/// <summary>
/// Stricter syntax rules applied after MailAddress parsing; returns false at the first rule an
/// address breaks.
/// </summary>
private static bool EmailValidationAdvanced(string pEmail)
{
    // Provjera basic formata
    string[] parts = pEmail.Split('@');
    // Exactly one @ is allowed, so any address with a second @, even inside a quoted local part,
    // is rejected.
    if (parts.Length != 2) return false;
    
    string localPart = parts[0];
    string domain = parts[1];
    
    // Validacija local part (part prije @)
    // - ne smije imati previše posebnih karaktera zajedno
    
    // Regex za prepoznavanje upitnih obrazaca u local part
    string localPattern = @"^[a-zA-Z0-9]+([_.+\-][a-zA-Z0-9]+)*[_.+\-]?$";
    // Local part: letters and digits, optionally split by single _ . + or - characters, with one
    // such character allowed at the end; e.g. "ab.cd" and "ab_" match, ".ab" and "ab..c" do not.
    var localRegex = new System.Text.RegularExpressions.Regex(localPattern);
    
    if (!localRegex.IsMatch(localPart))
        return false;
    
    // Provjera za ponavljajuće karaktere (npr. "..." ili "+++")
    string repeatPattern = @"([_.+\-])\1+";
    // Rejects any run of one separator repeated, e.g. "a++b" or "a--".
    var repeatRegex = new System.Text.RegularExpressions.Regex(repeatPattern);
    if (repeatRegex.IsMatch(localPart))
        return false;
    
    // Provjera domain part
    // - ne smije počinjati ili završavati s crticom
    string domainPattern = @"^[a-zA-Z0-9]([a-zA-Z0-9-]*[a-zA-Z0-9])?(\.[a-zA-Z0-9]([a-zA-Z0-9-]*[a-zA-Z0-9])?)*\.[a-zA-Z]{2,}$";
    // Domain: dot-separated labels of letters, digits and hyphens that neither start nor end with
    // a hyphen, ending in a letters-only top-level label of two or more; e.g. "mail.x.de" passes,
    // while "x.d", "-x.de" and a bare "localhost" fail.
    var domainRegex = new System.Text.RegularExpressions.Regex(domainPattern);
    
    if (!domainRegex.IsMatch(domain))
        return false;
    
    return true;
}
}
}
