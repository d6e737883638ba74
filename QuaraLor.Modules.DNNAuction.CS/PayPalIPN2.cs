/*
 * Handles a PayPal payment notification posted to this page. Page_Load reads each posted form
 * field, checks the transaction type and status, and rebuilds the fields into a validation request
 * that it posts back to PayPal. When PayPal answers VERIFIED, a nonzero amount is written to the
 * auction ledger for the user, and a zero amount is logged as potential fraud.
 */
using System;
using System.IO;
using System.Net;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Security.Roles;

namespace QuaraLor.Modules.DNNAuction
{
	public class PayPalIPN2 : DotNetNuke.Framework.PageBase, System.Web.SessionState.IRequiresSessionState
	{
		protected System.Web.Profile.DefaultProfile Profile
		{
			get { return (System.Web.Profile.DefaultProfile)Context.Profile; }
		}

		protected ASP.global_asax ApplicationInstance
		{
			get { return (ASP.global_asax)Context.ApplicationInstance; }
		}
		public PayPalIPN2()
		{
			// Init runs before Load in the page lifecycle, so InitializeComponent runs before any
			// form processing.
			Init += Page_Init;
			Load += Page_Load;
		}

		//'This call is required by the Web Form Designer.
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
		}

		private void Page_Init(object sender, EventArgs e)
		{
			//CODEGEN: This method call is required by the Web Form Designer
			//Do not modify it using the code editor.
			InitializeComponent();
		}

		private void Page_Load(object sender, EventArgs e)
		{
			double AmountPaid = 0;
			int UserID = 0;
			string Item_Number = "";
			bool ForceVerify = false;
			string Receiver_Email = DotNetNuke.Common.Utilities.Null.NullString;
			RoleController rc;
			PortalController pc;
			try
			{
				//'Put user code to initialize the page here
				bool ValidTxn = true;
				int PortalId = PortalSettings.PortalId;
				string Response;
				string Txn_id;
				rc = new RoleController();
				pc = new PortalController();
				// Each field is appended in the order it was received, with its value encoded, so
				// the post-back repeats the notification after the validate command.
				string strPostData = "cmd=_notify-validate";
				foreach (string strKey in Request.Form)
				{
					string strValue = Request.Form[strKey];
					switch (strKey)
					{
						case "txn_type":
							string strTransactionType;
							strTransactionType = strValue;
							// Signup, payment and web_accept types pass unchanged, and
							// subscr_cancel also leaves ValidTxn alone; any other type rejects.
							switch (strTransactionType)
							{
								case "subscr_signup":
								case "subscr_payment":
								case "web_accept":
									{
										break;
									}

								case "subscr_cancel":
									ForceVerify = true;
									break;
								default:
									ValidTxn = false;
									break;
							}

							break;
						case "payment_status":
							// Only the exact value "Completed" passes; for example, "Pending"
							// rejects.
							if (strValue != "Completed")
							{
								ValidTxn = false;
							}

							break;
						case "txn_id":
							Txn_id = strValue;
							break;
						case "receiver_email":
							Receiver_Email = strValue;
							break;
						case "mc_gross":
							// Both mc_gross and mc_gross_1 write AmountPaid, so whichever arrives
							// later wins; a non-numeric value throws into the outer catch.
							AmountPaid = double.Parse(strValue);
							break;
						case "mc_gross_1":
							AmountPaid = double.Parse(strValue);
							break;
						case "item_name":
							Item_Number = strValue;
							break;
						case "item_name1":
							Item_Number = strValue;
							break;
						case "custom":
							// The custom field carries the user id; a non-integer value throws, so
							// nothing is recorded.
							UserID = int.Parse(strValue);
							break;
						case "email":
							string Email = strValue;
							break;
					}

					strPostData = strPostData + string.Format("&{0}={1}", strKey, DotNetNuke.Common.Globals.HTTPPOSTEncode(strValue));
				}
				if (ValidTxn)
				{
					HttpWebRequest objRequestIPN;
					// An AppSettings entry can redirect validation; otherwise the live PayPal
					// endpoint is used.
					string strRequest = System.Configuration.ConfigurationManager.AppSettings["PayPalIPNUrl"] ?? "https://www.paypal.com/cgi-bin/webscr";
					objRequestIPN = (HttpWebRequest)WebRequest.Create(strRequest);
					objRequestIPN.Method = "POST";
					objRequestIPN.ContentLength = strPostData.Length;
					objRequestIPN.ContentType = "application/x-www-form-urlencoded";
					var myWriter = new StreamWriter(objRequestIPN.GetRequestStream());
					myWriter.Write(strPostData);
					myWriter.Close();
					var objResponse = (HttpWebResponse)objRequestIPN.GetResponse();
					var objReader = new StreamReader(objResponse.GetResponseStream());
					Response = objReader.ReadToEnd();
					objReader.Close();
					// Any reply other than exactly "VERIFIED" rejects.
					switch (Response)
					{
						case "VERIFIED":
							break;
						default:
							ValidTxn = false;
							break;
					}
				}

				if (ValidTxn)
				{
					if (AmountPaid != 0)
					{
						var objProcessAuction = new ProcessAuction();
						// The ledger entry takes the user id as a string, the item name and the
						// amount, dated today through ymd.
						objProcessAuction.addledger(System.Convert.ToString(UserID), "0", Item_Number, 0, AmountPaid, System.Convert.ToDateTime(new ConnectDB().ymd(DateTime.Now)));
					}
					else
					{
						// Logging failures are swallowed so they never reach the page exception
						// handler.
						try
						{
							var objEventLog = new DotNetNuke.Services.Log.EventLog.EventLogController();
							DotNetNuke.Services.Log.EventLog.LogInfo objEventLogInfo = new DotNetNuke.Services.Log.EventLog.LogInfo();
							objEventLogInfo.LogPortalID = PortalId;
							objEventLogInfo.LogPortalName = PortalSettings.PortalName;
							objEventLogInfo.LogUserID = UserID;
							objEventLogInfo.LogTypeKey = "POTENTIAL PAYPAL PAYMENT FRAUD";
							objEventLog.AddLog(objEventLogInfo);
						}
						catch (Exception exc)
						{
						}
					}
				}
			}
			catch (Exception exc)
			{
				//Module failed to load
				DotNetNuke.Services.Exceptions.Exceptions.ProcessPageLoadException(exc);
			}
		}

	}
}
