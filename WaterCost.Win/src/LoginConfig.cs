/*
 * Holds login and startup settings as plain fields behind get/set properties, with no validation
 * or persistence of its own, so callers read and write them directly. The defaults are false for
 * every flag except SoftS, which starts true; empty strings for the default user and the SQL
 * Server credentials; and an eleven-slot recent-users array.
 */
using System.Data.SqlClient;
namespace WaterCost.Win
{
	/// <summary>
	/// configuration for login process.
	/// </summary>
	public class LoginConfig
	{
		private bool bSkipLogin = false;
		private bool bNotBackup = false;
		private bool bAutoOpenRation = false;
		private bool bAutoOpenItem = false;
		private bool bSoftS = true;

		private string szDefaultUser = "";
		private string szDefaultPass = "";
		private string szSqlServName = "";
		private string szSqlServUser = "";
		private string szSqlServPass = "";
		/// <summary>
		/// Each of the eleven slots starts as null, not as an empty string. The RecentUsers setter
		/// can replace the array with one of any length.
		/// </summary>
		private string[] szRecentUsers = new string[11];
		public LoginConfig()
		{
		}

		public bool NotAutoBackup
		{
			get
			{
				return bNotBackup;
			}
			set
			{
				bNotBackup = value;
			}
		}
		public bool AutoOpenRation
		{
			get
			{
				return bAutoOpenRation;
			}
			set
			{
				bAutoOpenRation = value;
			}
		}
		public bool AutoOpenItem
		{
			get
			{
				return bAutoOpenItem;
			}
			set
			{
				bAutoOpenItem = value;
			}
		}
		public bool SoftS
		{
			get
			{
				return this.bSoftS;
			}
			set
			{
				bSoftS=value;
			}
		}
		/// <summary>
		/// AutoLogin reads and writes the bSkipLogin field.
		/// </summary>
		public bool AutoLogin
		{
			get
			{
				return bSkipLogin;
			}
			set
			{
				bSkipLogin = value;
			}
		}
		public string DefaultUser
		{
			get
			{
				return szDefaultUser;
			}
			set
			{
				szDefaultUser = value;
			}
		}
		public string DefaultPass
		{
			get
			{
				return szDefaultPass;
			}
			set
			{
				szDefaultPass = value;
			}
		}
		public string SqlServName
		{
			get 
			{
				return szSqlServName;
			}
			set
			{
				szSqlServName = value;
			}
		}		
		public string SqlServUser
		{
			get 
			{
				return szSqlServUser;
			}
			set
			{
				szSqlServUser = value;
			}
		}
		public string SqlServPass
		{
			get 
			{
				return szSqlServPass;
			}
			set
			{
				szSqlServPass = value;
			}
		}
		/// <summary>
		/// The getter hands out this object's own array, so a caller's changes to its elements
		/// alter the stored list.
		/// </summary>
		public string[] RecentUsers
		{
			get
			{
				return szRecentUsers;
			}
			set
			{
				szRecentUsers = value;
			}
		}
	}
}
