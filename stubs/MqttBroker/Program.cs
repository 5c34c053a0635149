// Stand-in for the scanner dock's MQTT broker (a server on the LAN): MQTTnet.Server on 127.0.0.1:<port>.
// Usage: MqttBroker <port> [<topic> <file>]: the file's text waits there as a retained message, e.g. the dock's scans
// for ixsania/opndock/scan. Prints "ready" once listening; stops when standard input closes.
using System.Net;
using MQTTnet;
using MQTTnet.Server;

var options = new MqttServerOptionsBuilder().WithDefaultEndpoint().WithDefaultEndpointBoundIPAddress(IPAddress.Loopback)
    .WithDefaultEndpointBoundIPV6Address(IPAddress.None).WithDefaultEndpointPort(int.Parse(args[0])).Build();
using var server = new MqttServerFactory().CreateMqttServer(options);
await server.StartAsync();
if (args.Length > 2)
    await server.InjectApplicationMessage(new InjectedMqttApplicationMessage(new MqttApplicationMessageBuilder()
        .WithTopic(args[1]).WithPayload(File.ReadAllText(args[2])).WithRetainFlag()
        .WithQualityOfServiceLevel(MQTTnet.Protocol.MqttQualityOfServiceLevel.ExactlyOnce).Build()));
Console.WriteLine("ready");
Console.In.ReadToEnd();
await server.StopAsync();
