/*
 * Wraps static QuaneFen and SuiteActivation licensing calls behind one object. The constructor
 * sets path variables, checkTrialLicense runs validation and copies the results into public flags,
 * and the other methods show activation wizards or forward single queries. Path setup must come
 * before any validation call, so trial checks and count decrements repeat it when the init flag is
 * false.
 */
using System;
using System.Windows.Forms;
using GardaTia.Logging;

namespace GardaTia.Licensing
{
	/// <summary>
	/// This is a License manager.
	/// </summary>
	public class LicenseManager
	{
		private const string CLASSNAME = "LicenseManager";

		/// <summary>
		/// These stay false until checkTrialLicense copies validation results into them.
		/// </summary>
		public bool isTrialVersion = false;
		public bool isValidInstallation = false;
		public bool isEvaluationExpired = false;
		public bool isInitLicenseManager = false;
		public bool isCorePackActivated = false;

		public LicenseManager()
		{
			init_LicenseVars();
			this.isInitLicenseManager = true;
		}

		/// <summary>
		/// Sets the QuaneFen path from the location SuiteActivation reports, then derives the other
		/// path variables from it, so this order matters.
		/// </summary>
		public static void init_LicenseVars()
		{
			QuaneFen.Utils.InteractivityBuilderPath = SuiteActivation.Utils.GetBelrivoPath();
			QuaneFen.Utils.SetPathVariables();
		}

		public bool checkTrialLicense()
		{
			if(!isInitLicenseManager)
			{
				init_LicenseVars();
			}
            QuaneFen.Utils.TrialOptions options = new QuaneFen.Utils.TrialOptions();
            options = 0;
			// Validation runs first so that the flag reads below see its results.
			QuaneFen.Validate.MainInvoke(options);
			isTrialVersion = QuaneFen.Validate.CheckIfTrialVersion();
			isValidInstallation = QuaneFen.Utils.mgbValidInstallation;
			isEvaluationExpired = QuaneFen.Validate.CheckFormStatus();
			isCorePackActivated = QuaneFen.Utils.mgbIsCorePackActivated;

			return this.isTrialVersion;
		}

		public bool CheckIfNFR()
		{
			return QuaneFen.Validate.mgbNFR;
		}

		/// <summary>
		/// Blocks until the wizard closes; any exception is logged rather than thrown, and the form
		/// is disposed either way.
		/// </summary>
		public void showActivationForm()
		{
			SuiteActivation.ActivationWizard form1 = null;
			try
			{
				form1 = new SuiteActivation.ActivationWizard();
				form1.ShowDialog();
				form1.TopMost = true;
			}
			catch(Exception ex)
			{
                LogManager.Log(ex);
			}
			finally
			{
				if(form1 != null) form1.Dispose();
			}
		}

		public void showDeactivationForm()
		{
			SuiteActivation.DeactivationWizard form1 = null;
			try
			{
				form1 = new SuiteActivation.DeactivationWizard();
				form1.ShowDialog();
				form1.TopMost = true;
			}
			catch(Exception ex)
			{
                LogManager.Log(ex);
			}
			finally
			{
				if(form1 != null) form1.Dispose();
			}
		}

		/// <summary>
		/// Only trial callers decrement the count, and a false flag does nothing. The ref parameter
		/// is read but never changed here.
		/// </summary>
		public void decrementActivityCount(ref bool prmbIsTrial)
		{
			if(prmbIsTrial)
			{
				if(!this.isInitLicenseManager)
				{
					init_LicenseVars();
				}
				QuaneFen.Validate.UpdateCountLicenseDecrement();
			}
		}
		public bool IsPackActivated(string prmsPackName, ref bool prmbInValidExtendedDays)
		{
			return QuaneFen.Validate.IsPackActivated(prmsPackName, ref prmbInValidExtendedDays);
		}
		public bool IsValidateLicense()
		{
			return QuaneFen.Validate.IsValidateLicense();
		}
	}
}
