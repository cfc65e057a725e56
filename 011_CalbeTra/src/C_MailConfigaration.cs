/*
 * Holds the settings for sending mail through one of three transports and for reading a mailbox,
 * and validates them through the base class error list. The transport is picked by the single
 * integer SendMailUsing, and UseOAuth2Client, UseGraphClient and UseSmtpClient are all derived
 * from it, so only that value needs to be set. Several getters substitute defaults or fall back to
 * the sending account, so a read can differ from what was stored. CloneData copies through those
 * same getters, so a clone stores the substituted values.
 */
using System;
using System.Runtime.CompilerServices;
using System.Text.Json;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace CalbeTra;

public class C_MailConfigaration : C_ValidData
{
	/// <summary>
	/// Transport codes stored in SendMailUsing; only 1 and 2 are tested directly, so 0 or any other
	/// number reads as SMTP through UseSmtpClient.
	/// </summary>
	public const int SendMailUsingOuth = 1;

	public const int SendMailUsingGrap = 2;

	public const int SendMailUsingSmtp = 0;

	private string _smtpFrom;

	private string _smtpHost;

	private string _smtpPassword;

	private string _smtpPort;

	private string _smtpUserName;

	private string _smtpDomain;

	private bool _smtpSslTls;

	private bool _notifyEmail;

	private bool _usernameEmailFormat;

	private bool _useUserCredentials;

	private int _sendMailType;

	private string _AplicationClientId;

	private string _AplicationTenantId;

	private string _AplicationSecret;

	private string _OAuthScopes;

	private string _OAuthRedirectUri;

	private string _smtpInboxFolder;

	private string _smtpMailbox;

	private string _smtpInboxHost;

	private string _smtpInboxPort;

	private string _smtpInboxUserName;

	private string _smtpInboxPassword;

	private bool _smtpInboxSslTls;

	private bool _useInboxAuthenticateOAuth2;

	private bool _smtpInboxImap;

	/// <summary>
	/// Write-only, so the JSON round trip in CloneData cannot carry it and it is copied by hand
	/// there; ValidData uses it to decide whether the SMTP user name must itself be an e-mail
	/// address.
	/// </summary>
	public bool CheckUserNameMailFormat
	{
		set
		{
			_usernameEmailFormat = value;
		}
	}

	public string SmtpFrom
	{
		get
		{
			return _smtpFrom;
		}
		set
		{
			_smtpFrom = value;
		}
	}

	public string SmtpHost
	{
		get
		{
			return _smtpHost;
		}
		set
		{
			_smtpHost = value;
		}
	}

	public string SmtpPort
	{
		get
		{
			return _smtpPort;
		}
		set
		{
			_smtpPort = value;
		}
	}

	public string SmtpPassword
	{
		get
		{
			return _smtpPassword;
		}
		set
		{
			_smtpPassword = value;
		}
	}

	public string SmtpUserName
	{
		get
		{
			return _smtpUserName;
		}
		set
		{
			_smtpUserName = value;
		}
	}

	public string SmtpDomain
	{
		get
		{
			return _smtpDomain;
		}
		set
		{
			_smtpDomain = value;
		}
	}

	public bool UseUserCredentials
	{
		get
		{
			return _useUserCredentials;
		}
		set
		{
			_useUserCredentials = value;
		}
	}

	public bool UseOAuth2Client => SendMailUsing == SendMailUsingOuth;

	/// <summary>
	/// True only when neither OAuth2 nor Graph is selected, e.g. SendMailUsing = 5 still yields
	/// true here.
	/// </summary>
	public bool UseSmtpClient
	{
		get
		{
			if (!UseOAuth2Client)
			{
				return !UseGraphClient;
			}
			return false;
		}
	}

	public bool UseGraphClient => SendMailUsing == SendMailUsingGrap;

	public int SendMailUsing
	{
		get
		{
			return _sendMailType;
		}
		set
		{
			_sendMailType = value;
		}
	}

	public bool SmtpSSL
	{
		get
		{
			return _smtpSslTls;
		}
		set
		{
			_smtpSslTls = value;
		}
	}

	public bool SmtpNotifyEmail
	{
		get
		{
			return _notifyEmail;
		}
		set
		{
			_notifyEmail = value;
		}
	}

	public string InboxFolder
	{
		get
		{
			return _smtpInboxFolder;
		}
		set
		{
			_smtpInboxFolder = value;
		}
	}

	public string Mailbox
	{
		get
		{
			// Trimmed on read; a null field comes back as an empty string from the VB Trim
			// function.
			return Strings.Trim(_smtpMailbox);
		}
		set
		{
			_smtpMailbox = value;
		}
	}

	public string AplicationClientId
	{
		get
		{
			return _AplicationClientId;
		}
		set
		{
			_AplicationClientId = value;
		}
	}

	public string AplicationTenantId
	{
		get
		{
			return _AplicationTenantId;
		}
		set
		{
			_AplicationTenantId = value;
		}
	}

	public string AplicationSecret
	{
		get
		{
			return _AplicationSecret;
		}
		set
		{
			_AplicationSecret = value;
		}
	}

	public string OAuthScopes
	{
		get
		{
			// Operators.CompareString treats null like an empty string, so an unset or empty value
			// yields the built-in semicolon-separated default scope list.
			if (Operators.CompareString(_OAuthScopes, "", TextCompare: false) == 0)
			{
				return "email;https://outlook.office365.com/IMAP.AccessAsUser.All;https://outlook.office365.com/POP.AccessAsUser.All;https://outlook.office365.com/SMTP.Send";
			}
			return _OAuthScopes;
		}
		set
		{
			_OAuthScopes = value;
		}
	}

	public string OAuthRedirectUri
	{
		get
		{
			if (Operators.CompareString(_OAuthRedirectUri, "", TextCompare: false) == 0)
			{
				return "https://login.microsoftonline.com/common/oauth2/nativeclient";
			}
			return _OAuthRedirectUri;
		}
		set
		{
			_OAuthRedirectUri = value;
		}
	}

	public string InboxHost
	{
		get
		{
			return _smtpInboxHost;
		}
		set
		{
			_smtpInboxHost = value;
		}
	}

	public string InboxPort
	{
		get
		{
			return _smtpInboxPort;
		}
		set
		{
			_smtpInboxPort = value;
		}
	}

	public string InboxUserName
	{
		get
		{
			return Strings.Trim((Operators.CompareString(_smtpInboxUserName, "", TextCompare: false) == 0) ? _smtpUserName : _smtpInboxUserName);
		}
		set
		{
			_smtpInboxUserName = value;
		}
	}

	public string InboxPassword
	{
		get
		{
			if (Operators.CompareString(_smtpInboxPassword, "", TextCompare: false) != 0)
			{
				return _smtpInboxPassword;
			}
			return _smtpPassword;
		}
		set
		{
			_smtpInboxPassword = value;
		}
	}

	public bool InboxSSL
	{
		get
		{
			return _smtpInboxSslTls;
		}
		set
		{
			_smtpInboxSslTls = value;
		}
	}

	public bool InboxUseAuthenticateOAuth2
	{
		get
		{
			return _useInboxAuthenticateOAuth2;
		}
		set
		{
			_useInboxAuthenticateOAuth2 = value;
		}
	}

	public bool UseInboxImap
	{
		get
		{
			return _smtpInboxImap;
		}
		set
		{
			_smtpInboxImap = value;
		}
	}

	public C_MailConfigaration()
	{
		// Defaults: SMTP transport, no SSL on either side, no OAuth2 inbox login, IMAP flag off,
		// and user names must be e-mail addresses.
		_smtpSslTls = false;
		_notifyEmail = false;
		_usernameEmailFormat = true;
		_useUserCredentials = true;
		_sendMailType = SendMailUsingSmtp;
		_smtpInboxSslTls = false;
		_useInboxAuthenticateOAuth2 = false;
		_smtpInboxImap = false;
		_sendMailType = SendMailUsingSmtp;
	}

	public C_MailConfigaration(string pSmtpHost, string pSmtpPort)
		: this()
	{
		_smtpHost = pSmtpHost;
		_smtpPort = pSmtpPort;
	}

	public C_MailConfigaration CloneData()
	{
		// JSON reads every public getter, so the clone stores the defaults and fallbacks those
		// getters return (default scopes, trimmed mailbox, inbox credentials taken from SMTP) as
		// real values; the derived read-only flags are not written back on deserialization.
		C_MailConfigaration clone = JsonSerializer.Deserialize<C_MailConfigaration>(JsonSerializer.Serialize(this));
		clone.CheckUserNameMailFormat = _usernameEmailFormat;
		return clone;
	}

	public override bool ValidData()
	{
		bool valid = false;
		CleaErrors();
		// OAuth2 and Graph both need client and tenant IDs; only Graph also needs the client
		// secret.
		if (UseOAuth2Client || UseGraphClient)
		{
			if (Operators.CompareString(AplicationClientId, "", TextCompare: false) == 0)
			{
				AddErrorMsg("Client-Id ist nicht vorhanden.");
			}
			if (Operators.CompareString(AplicationTenantId, "", TextCompare: false) == 0)
			{
				AddErrorMsg("Tenant-Id ist nicht vorhanden.");
			}
			if (UseGraphClient && Operators.CompareString(AplicationSecret, "", TextCompare: false) == 0)
			{
				AddErrorMsg("Client-Secret ist nicht vorhanden.");
			}
		}
		// Any credential error ends validation here, so e.g. a Graph setup with a missing secret
		// returns false without reporting a missing sender address.
		if (!IsValid)
		{
			valid = false;
		}
		else
		{
			// Graph needs only a valid sender address; host, port and user name are not checked
			// for it.
			if (UseGraphClient)
			{
				if (Operators.CompareString(SmtpFrom, "", TextCompare: false) == 0)
				{
					AddErrorMsg("Smtp MailFrom ist nicht vorhanden.");
				}
				else
				{
					string pErrorMsg = "";
					if (!C_MailChecking.CheckEmailAddres(SmtpFrom, ref pErrorMsg))
					{
						AddErrorMsg("Smtp MailFrom ist ungültig. [" + pErrorMsg + "]");
					}
				}
			}
			else
			{
				// SMTP and OAuth2 share this branch: host, port, user name and sender are all
				// required.
				if (Operators.CompareString(SmtpHost, "", TextCompare: false) == 0)
				{
					AddErrorMsg("Smtp Host ist nicht vorhanden.");
				}
				if (Operators.CompareString(SmtpPort, "", TextCompare: false) == 0)
				{
					AddErrorMsg("Smtp Port ist nicht vorhanden.");
				}
				// The user name is checked as an address only while CheckUserNameMailFormat is
				// left true.
				if (Operators.CompareString(SmtpUserName, "", TextCompare: false) == 0)
				{
					AddErrorMsg("Smtp UserName ist nicht vorhanden.");
				}
				else if (_usernameEmailFormat)
				{
					string pErrorMsg2 = "";
					if (!C_MailChecking.CheckEmailAddres(SmtpUserName, ref pErrorMsg2))
					{
						AddErrorMsg("Smtp UserName ist ungültig. [" + pErrorMsg2 + "]");
					}
				}
				if (Operators.CompareString(SmtpFrom, "", TextCompare: false) == 0)
				{
					AddErrorMsg("Smtp MailFrom ist nicht vorhanden.");
				}
				else
				{
					string pErrorMsg3 = "";
					if (!C_MailChecking.CheckEmailAddres(SmtpFrom, ref pErrorMsg3))
					{
						AddErrorMsg("Smtp MailFrom ist ungültig. [" + pErrorMsg3 + "]");
					}
				}
			}
			// Only reached when the credential checks passed, so the result reflects the
			// transport-specific checks.
			valid = IsValid;
		}
		return valid;
	}
}
