/*
 * Declares the DataVersion enum and IMRegistryAdapter, a contract that groups reads and writes of
 * application state: app name and version, the active data version, account ids, the
 * account-to-users map, the current account and user, domain, proxy and SQL server settings, and a
 * few flags and a timeout. Several write operations are paired with a GetFSettingsLeafTo... method
 * that takes the same input and returns FSettingsLeaf values instead of returning nothing. The
 * interface holds no state itself and declares no required order of calls.
 */
using SelnoTix.Foundation.ConfigurationsFoundation;

namespace SelnoTix.Domain.Configurations.Adapters
{
	public enum DataVersion
	{
		/// <summary>
		/// NotAppliable is a third result, besides A and B, that callers of GetActiveDataVersion
		/// have to handle.
		/// </summary>
		A, B, NotAppliable
	}

	public interface IMRegistryAdapter
	{
		DataVersion GetActiveDataVersion();
		string GetCurrentAppVersionNumber();
		string GetCurrentAppName();
		long GetNewAccountId(global::ASInterfaces.UserInterfaces.IAccount account);
		long ReadCurrentUserId();

		/// <summary>
		/// Updates all accounts and users in the registry
		/// </summary>
		void UpdateHKLMUsers(System.Collections.Generic.Dictionary<global::ASInterfaces.UserInterfaces.IAccount, System.Collections.Generic.SortedSet<global::ASInterfaces.UserInterfaces.IUser>> users);

		/// <summary>
		/// Updates only users within accounts in the registry.
		/// If values are empty will be removed
		/// </summary>
		void UpdateUsers(System.Collections.Generic.Dictionary<global::ASInterfaces.UserInterfaces.IAccount, System.Collections.Generic.SortedSet<global::ASInterfaces.UserInterfaces.IUser>> users);

		/// <summary>
		/// Updates accounts in the registry
		/// If values are empty will be removed
		/// </summary>
		void UpdateOnlyAccounts(System.Collections.Generic.Dictionary<global::ASInterfaces.UserInterfaces.IAccount, System.Collections.Generic.SortedSet<global::ASInterfaces.UserInterfaces.IUser>> users);

		/// <summary>
		/// Returns leaves for a single account, whereas the next method takes the whole
		/// account-to-users map, as UpdateOnlyAccounts does.
		/// </summary>
		System.Collections.Generic.List<FSettingsLeaf> GetFSettingsLeafToUpdateAccountInRegistry(global::ASInterfaces.UserInterfaces.IAccount account);
		/// <summary>
		/// In every map of this interface each account's users sit in a SortedSet, so they are
		/// distinct under the set's comparer and enumerate in sorted order.
		/// </summary>
		System.Collections.Generic.List<FSettingsLeaf> GetFSettingsLeafToUpdateOnlyAccounts(System.Collections.Generic.Dictionary<global::ASInterfaces.UserInterfaces.IAccount, System.Collections.Generic.SortedSet<global::ASInterfaces.UserInterfaces.IUser>> users);
		/// <summary>
		/// Updates users in the registry
		/// If values are empty will be removed
		/// </summary>
		void UpdateOnlyUsers(System.Collections.Generic.Dictionary<global::ASInterfaces.UserInterfaces.IAccount, System.Collections.Generic.SortedSet<global::ASInterfaces.UserInterfaces.IUser>> users);

		void SetCurrentAccount(global::ASInterfaces.UserInterfaces.IAccount account);
		/// <summary>
		/// Counterpart of SetCurrentAccount that returns one FSettingsLeaf for the account rather
		/// than a list.
		/// </summary>
		FSettingsLeaf GetFSettingsLeafToSetCurrentAccount(global::ASInterfaces.UserInterfaces.IAccount account);
		void SetCurrentUser(global::ASInterfaces.UserInterfaces.IUser user);
		void WriteCurrentUserToRegistry(global::ASInterfaces.UserInterfaces.IUser user);

		void SaveUserSpecificSettings(SelnoTix.Domain.ASInterfaces.SettingsInterfaces.IDomainSettings settings);

		void SaveInstallRootSettings(SelnoTix.Domain.ASInterfaces.SettingsInterfaces.IDomainSettings settings);
		/// <summary>
		/// Returns one leaf for the same settings object that SaveInstallRootSettings receives.
		/// </summary>
		FSettingsLeaf GetFSettingsLeafToSaveInstallRootSettings(SelnoTix.Domain.ASInterfaces.SettingsInterfaces.IDomainSettings settings);
		void UpdateLiveUpdateProxySettings(SelnoTix.Domain.ASInterfaces.SettingsInterfaces.ILiveUpdateProxySettings liveUpdateSettings);
		void UpdateSqlServerSettings(SelnoTix.Domain.ASInterfaces.SettingsInterfaces.ISqlServerSettings sqlServerSettings);

		void SaveAutoUploadSettings(SelnoTix.Domain.ASInterfaces.SettingsInterfaces.IDomainSettings settings);
		bool GetShouldCheckIfFlightsWereDownloadedBeforeUpload();

		bool GetShouldUseNewRouteGenerator();

		int GetInfoWarningBannerAutoTimeoutSeconds();
		bool ReadRWAIsEnabled();
		void WriteRWAIsEnabled(bool bIsEnabled);
	}
}
