// Stand-in for the SMTP server the product mails its reports and alerts through: listens on 127.0.0.1 at the port
// given, accepts every message (no authentication, no TLS) and writes each one, as received, to an .eml file in the
// folder given. Usage: dotnet run --project stubs/Smtp -- <port> <folder>
using System.Net;
using System.Net.Sockets;
using System.Text;

// Accepts connections in a loop and hands each to Serve on its own task, so sessions run side by
// side; each session keeps its own sender and recipient state and saves every completed DATA to a
// new file.
var port = int.Parse(args[0]);
var folder = Directory.CreateDirectory(args[1]).FullName;
var listener = new TcpListener(IPAddress.Loopback, port);
listener.Start();
Console.WriteLine($"SMTP stand-in on 127.0.0.1:{port}, writing mail to {folder}");
while (true)
{
    var client = await listener.AcceptTcpClientAsync();
    _ = Task.Run(() => Serve(client));
}

async Task Serve(TcpClient client)
{
    using var connection = client;
    var stream = client.GetStream();
    var reader = new StreamReader(stream, Encoding.Latin1);
    var writer = new StreamWriter(stream, Encoding.Latin1) { NewLine = "\r\n", AutoFlush = true };
    await writer.WriteLineAsync("220 localhost SMTP stand-in ready");
    var recipients = 0;
    var sender = false;
    while (await reader.ReadLineAsync() is string line)
    {
        var verb = line.Split(' ', 2)[0].ToUpperInvariant();
        switch (verb)
        {
            case "EHLO":
            case "HELO":
                await writer.WriteLineAsync(verb == "EHLO" ? "250-localhost\r\n250 8BITMIME" : "250 localhost");
                break;
            case "MAIL":
                (sender, recipients) = (true, 0);
                await writer.WriteLineAsync("250 OK");
                break;
            case "RCPT":
                recipients++;
                await writer.WriteLineAsync(sender ? "250 OK" : "503 MAIL first");
                break;
            case "DATA" when sender && recipients > 0:
                await writer.WriteLineAsync("354 End data with <CR><LF>.<CR><LF>");
                var message = new StringBuilder();
                while (await reader.ReadLineAsync() is string data && data != ".")
                    message.Append(data.StartsWith('.') ? data[1..] : data).Append("\r\n");
                // The message is stored as received, without the Received trace line that an RFC
                // 5321 server adds.
                var file = Path.Combine(folder, $"{DateTime.UtcNow:yyyyMMddHHmmssfff}-{Guid.NewGuid():N}.eml");
                await File.WriteAllTextAsync(file, message.ToString(), Encoding.Latin1);
                Console.WriteLine($"Received {file}");
                (sender, recipients) = (false, 0);
                await writer.WriteLineAsync("250 OK: queued");
                break;
            case "DATA":
                await writer.WriteLineAsync("503 MAIL and RCPT first");
                break;
            case "RSET":
                (sender, recipients) = (false, 0);
                await writer.WriteLineAsync("250 OK");
                break;
            case "NOOP":
                await writer.WriteLineAsync("250 OK");
                break;
            case "QUIT":
                await writer.WriteLineAsync("221 Bye");
                return;
            default:
                await writer.WriteLineAsync("502 Command not implemented");
                break;
        }
    }
}
