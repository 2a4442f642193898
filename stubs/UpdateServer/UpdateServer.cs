// Stand-in for the software update server, which cannot be had. It speaks the protocol of
// DaltaRex's clsClientThread on 127.0.0.1 and answers request 8200 (the list of update files) and
// 8300 (one file) from the files of a folder.
//   UpdateServer.exe <served folder> <client install folder> [port]
// At start it makes an RSA key pair and writes its public key, encrypted with clsEncryption, as
// pk.smd into the client install folder. It runs until it is ended.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using DaltaRex;

namespace UpdateServer
{
    public class UpdateServer
    {
        private readonly string servedFolder;
        private readonly RSACryptoServiceProvider rsa = new RSACryptoServiceProvider();
        private readonly TcpListener listener;

        public static void Main(string[] args)
        {
            int port = args.Length > 2 ? int.Parse(args[2]) : clsSettings.DefaultServerPort;
            var server = new UpdateServer(args[0], args[1], port);
            Console.WriteLine("Update server stand-in on 127.0.0.1:" + port + ", serving " + Path.GetFullPath(args[0]));
            server.Serve();
        }

        public UpdateServer(string servedFolder, string clientFolder, int port)
        {
            this.servedFolder = servedFolder;
            File.WriteAllText(Path.Combine(clientFolder, "pk.smd"), new clsEncryption().EncryptData(rsa.ToXmlString(false)));
            listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
        }

        /// <summary>Answers connections, one at a time, until the listener is stopped.</summary>
        public void Serve()
        {
            try
            {
                while (true)
                {
                    using (Socket socket = listener.AcceptSocket())
                    {
                        try { Converse(socket); }
                        catch (Exception e) { Console.WriteLine("Connection failed: " + e.Message); }
                    }
                }
            }
            catch (SocketException) { }
            catch (ObjectDisposedException) { }
        }

        public void Stop()
        {
            listener.Stop();
        }

        private void Converse(Socket socket)
        {
            string hello = Encoding.ASCII.GetString(rsa.Decrypt(ReadBlock(socket), false));
            if (!hello.StartsWith("TALTEVAN"))
                throw new InvalidDataException("The session key does not start with TALTEVAN");
            string[] keyAndIV = hello.Substring("TALTEVAN".Length).Split(';');
            var des = new TripleDESCryptoServiceProvider { Key = Convert.FromBase64String(keyAndIV[0]), IV = Convert.FromBase64String(keyAndIV[1]) };
            WriteBlock(socket, Crypt(des.CreateEncryptor(), Encoding.ASCII.GetBytes("1")));

            var compress = new clsCompress();
            string request = Encoding.ASCII.GetString(compress.Decompress(Crypt(des.CreateDecryptor(), ReadBlock(socket))));
            string answer = Answer(request);
            WriteBlock(socket, Crypt(des.CreateEncryptor(), compress.Compress(Encoding.ASCII.GetBytes(answer))));
            Console.WriteLine("Answered request " + new clsMSRequest(request).intRequestNbr);
        }

        /// <summary>The answer's XML to a request's XML.</summary>
        protected virtual string Answer(string requestXml)
        {
            var request = new clsMSRequest(requestXml);
            var answer = new clsMSRequest(request.intRequestNbr);
            FileInfo[] files = new DirectoryInfo(servedFolder).GetFiles();
            if (request.intRequestNbr == (int)clsMSRequest.ReqMailServer.ClientSoftwareUpdate)
            {
                var list = new clsMSRequestClientSoftwareUpdate { i32FileCnt = files.Length };
                foreach (FileInfo file in files)
                {
                    list.AddFileInfoDetail(new clsMSRequestFileInfoRec { strFileName = file.Name, dtmFileDate = file.LastWriteTime, i32FileSize = (int)file.Length });
                    if (file.LastWriteTime > list.dtmLastUpdate)
                        list.dtmLastUpdate = file.LastWriteTime;
                }
                answer.cReqSecondary = list;
            }
            else if (request.intRequestNbr == (int)clsMSRequest.ReqMailServer.GetClientSoftwareUpdate)
            {
                var wanted = (clsMSRequestGetClientSoftwareUpdate)request.cReqSecondary;
                FileInfo file = Array.Find(files, f => f.Name == wanted.strFileName);
                if (file == null)
                    return Refuse(answer, (int)clsError.Code.RecordNotFound, "No such update file: " + wanted.strFileName);
                byte[] data = File.ReadAllBytes(file.FullName);
                answer.cReqSecondary = new clsMSRequestGetClientSoftwareUpdate { strFileName = file.Name, dtmFileDate = file.LastWriteTime, i32FileSize = data.Length, strRtrnFileData = Convert.ToBase64String(data) };
            }
            else
            {
                return Refuse(answer, (int)clsError.Code.InvalidRequest, "Unknown request " + request.intRequestNbr);
            }
            answer.intSecondaryCnt = 1;
            return answer.strXML;
        }

        private static string Refuse(clsMSRequest answer, int code, string description)
        {
            answer.intReturnCode = code;
            answer.strErrorDesc = description;
            return answer.strXML;
        }

        private static byte[] Crypt(ICryptoTransform transform, byte[] data)
        {
            return transform.TransformFinalBlock(data, 0, data.Length);
        }

        private static byte[] ReadBlock(Socket socket)
        {
            int length = BitConverter.ToInt32(ReadExactly(socket, 4), 0);
            return ReadExactly(socket, length);
        }

        private static byte[] ReadExactly(Socket socket, int length)
        {
            byte[] buffer = new byte[length];
            int read = 0;
            while (read < length)
            {
                int n = socket.Receive(buffer, read, length - read, SocketFlags.None);
                if (n == 0)
                    throw new EndOfStreamException("The client closed the connection");
                read += n;
            }
            return buffer;
        }

        private static void WriteBlock(Socket socket, byte[] data)
        {
            socket.Send(BitConverter.GetBytes(data.Length));
            socket.Send(data);
        }
    }
}
