/*
 * Publishes IRemoteService on a named IPC port so other processes, through ServiceProxy, can count
 * and read the drives. Each remote call goes through the static Reader, so Reader must be set
 * before the first call arrives.
 */
using System.Collections;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Security.Principal;
using System.Runtime.Serialization.Formatters;

public static class ServiceHost {
	private static HDDObserver.Implementation.SmartReader _Reader;

	public static HDDObserver.Implementation.SmartReader Reader {
		get { return _Reader; }
		set { _Reader = value; }
	}

	public static void RegisterService() {
		IDictionary properties = new Hashtable();

		// Setup IPC Channel
		properties["portName"] = "HDDObserverChanel";
		// Low limits what the channel deserializes from callers to basic types.
		properties["typeFilterLevel"] = TypeFilterLevel.Low;
		// authorizedGroup takes an account name, and that name is localized, so it is looked up
		// from the world SID.
		properties["authorizedGroup"] = GetEveryoneAccountName();
		properties["exclusiveAddressUse"] = false;
		IpcChannel channel = new IpcChannel(properties, null, null);
		ChannelServices.RegisterChannel(channel, false);
		RemotingConfiguration.RegisterWellKnownServiceType(typeof(IRemoteService), "HDDObserverIPCLink", WellKnownObjectMode.SingleCall);
	}

	public static string GetEveryoneAccountName() {
		var everyone = new SecurityIdentifier(WellKnownSidType.WorldSid, null);
		var account = everyone.Translate(typeof(NTAccount)) as NTAccount;
		// Falls back to the English name when the translated identity isn't an NTAccount.
		return account == null ? "Everyone" : account.Value;
	}
}
