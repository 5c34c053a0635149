// Stand-in for the scanner dock's MQTT broker (a server on the LAN): MQTTnet.Server on 127.0.0.1:<port>.
// Usage: MqttBroker <port> [<topic> <file>]: the file's text waits there for the first session that subscribes to the
// topic, e.g. the dock's scans for ixsania/opndock/scan, and goes to it once. Prints "ready" once listening; stops when
// standard input closes.
using System.Net;
using MQTTnet;
using MQTTnet.Server;

var options = new MqttServerOptionsBuilder().WithDefaultEndpoint().WithDefaultEndpointBoundIPAddress(IPAddress.Loopback)
    .WithDefaultEndpointBoundIPV6Address(IPAddress.None).WithDefaultEndpointPort(int.Parse(args[0]))
    .WithPersistentSessions().Build(); // a session opened with clean session false outlives its connection
using var server = new MqttServerFactory().CreateMqttServer(options);
string waiting = args.Length > 2 ? File.ReadAllText(args[2]) : null;
server.ClientSubscribedTopicAsync += async e =>
{
    if (waiting != null && e.TopicFilter.Topic == args[1] && Interlocked.Exchange(ref waiting, null) is string text)
        await server.InjectApplicationMessage(new InjectedMqttApplicationMessage(new MqttApplicationMessageBuilder()
            .WithTopic(args[1]).WithPayload(text)
            .WithQualityOfServiceLevel(MQTTnet.Protocol.MqttQualityOfServiceLevel.ExactlyOnce).Build()));
};
await server.StartAsync();
Console.WriteLine("ready");
Console.In.ReadToEnd();
await server.StopAsync();
