/*
 * Publishes one shared RemoteExecuter on a named IPC port for RemoteClient to call; Start must run
 * before a client connects.
 */
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;

public static class RemoteListener {
	private static IpcServerChannel channel;

	public static void Start() {
		channel = new IpcServerChannel("HDDObserverRemListener", "HDDObserverRemListener");
		ChannelServices.RegisterChannel(channel, false);
		RemotingConfiguration.RegisterWellKnownServiceType(typeof(RemoteExecuter), "RemExecuter", WellKnownObjectMode.Singleton);
	}
}
