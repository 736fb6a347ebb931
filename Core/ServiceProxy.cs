using System;
using System.Collections;
using System.Runtime.Serialization.Formatters;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Security.Principal;

public static class ServiceProxy {
	private static readonly object Lock = new object();
	private static bool _Disposed;
	private static IRemoteService _Service;

	public static IRemoteService Service {
		get {
			if (ServiceProxy._Disposed)
				throw new RemotingException();
			lock (ServiceProxy.Lock) {
				try {
					ServiceProxy._Service.UpdateLastAccess();
					return ServiceProxy._Service;
				} catch (Exception ex) {
					ServiceProxy._Disposed = true;
					ErrorLogger.LogError("Lost connection to service. Application will now exit", ex);
					// The main window ends the program on its own thread, saving its state.
					EventBus.Instance().Publish(EventKind.ExitRequested);
					throw;
				}
			}
		}
		set {
			ServiceProxy._Service = value;
		}
	}

	public static void Connect() {
		IDictionary properties = new Hashtable();
		properties["name"] = "HDDObserverChanelCLIENT"; // client-side channel has to have UNIQUE channel name so it doesn't conflict with server channel name
		properties["typeFilterLevel"] = TypeFilterLevel.Full; // if clients are callbacks, or you use events and raise them from server-side/to client objects
		properties["authorizedGroup"] = "Everyone";
		var channel = new IpcChannel(properties, null, null);
		ChannelServices.RegisterChannel(channel, false);
		//Create interface to Server object in another process
		ServiceProxy.Service = (IRemoteService)Activator.GetObject(typeof(IRemoteService), string.Format("ipc://{0}/{1}", "HDDObserverChanel", "HDDObserverIPCLink"));
	}
}
