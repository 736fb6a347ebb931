/*
 * Starts RemoteListener and calls RemoteClient.InvokeRemoteExecuter in the same process, expecting
 * the static RemoteExecuter.Changed event to fire exactly once; the handler is removed again even
 * on failure.
 */
using System;
using Xunit;

public class RemoteTests
{
    [Fact]
    public void SecondCopyReachesTheFirstCopysListener()
    {
        int raised = 0;
        EventHandler handler = (s, e) => raised++;
        RemoteExecuter.Changed += handler;
        try
        {
            RemoteListener.Start();
            RemoteClient.InvokeRemoteExecuter();
            Assert.Equal(1, raised);
        }
        finally
        {
            RemoteExecuter.Changed -= handler;
        }
    }
}
