/*
 * Registers an IPC client channel and calls OnChanged on the RemoteExecuter that RemoteListener
 * publishes in another process, reached by its port and URI.
 */
using System;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;

public static class RemoteClient {
	private static IpcClientChannel channel;

	public static void InvokeRemoteExecuter() {
		// The channel's name is fixed, so RegisterChannel refuses a second call in one process.
		channel = new IpcClientChannel("HDDObserverRemClient", new BinaryClientFormatterSinkProvider());
		ChannelServices.RegisterChannel(channel, false);
		var proxy = (RemoteExecuter)Activator.GetObject(typeof(RemoteExecuter), "ipc://HDDObserverRemListener/RemExecuter");
		proxy.OnChanged();
	}

}
