// Example of the outside program that drives VisionMate SR through the remoting interface
// IVMControl (the real client is a host program, not rebuilt here). It connects to
// tcp://localhost:8000/VMHS, sends each argument as a message and, after "Read", waits for the
// decoded rack and prints it.
using System;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using System.Threading;

static class Program
{
    static int Main(string[] args)
    {
        ChannelServices.RegisterChannel(new TcpChannel(0), false);
        var server = (IVMControl.IVMControl)Activator.GetObject(typeof(IVMControl.IVMControl), "tcp://localhost:8000/VMHS");
        Console.WriteLine("UI loaded: " + server.pUILoaded + ", enabled: " + server.pEnabled);
        foreach (string message in args)
        {
            string before = string.Join(",", server.p1DData ?? new string[0]);
            server.SendMessage(message);
            Console.WriteLine("sent " + message);
            if (message != "Read") continue;
            for (int i = 0; i < 600 && string.Join(",", server.p1DData ?? new string[0]) == before; i++) Thread.Sleep(100);
            Console.WriteLine("rack: " + string.Join(",", server.p1DData ?? new string[0]));
        }
        return 0;
    }
}
