/*
 * Sends one request to a server over TCP and returns its reply, protecting each exchange with a
 * per-call Triple DES key. SendRequest drives the sequence: it resolves and connects, sends the
 * key and IV sealed with the RSA public key, and reads the server's key-status reply. It then
 * sends the compressed, encrypted request and decrypts and decompresses the answer. WriteData and
 * ReadData frame every message with a four-byte length and block by polling every 100 ms.
 * Meanwhile the socket callbacks OnDataSend and OnDataReceived advance shared counters and the
 * shared buffer mbytDataBuf, so the public status fields change while a call is running.
 */
using Chilkat;
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Text;
using System.Threading;


namespace DaltaRex
{
    class clsClientThread
    {
        IAsyncResult		mAsynResult;
		public AsyncCallback pfnCallBack ;
        public AsyncCallback pfnSendCallBack;
        clsEncryption mEncryption = new clsEncryption();
        public Socket		mSocket;
        string              mstrServerAddress;
        int                 mintServerPort;
        int                 mintDataTimeout;
        /// <summary>
        /// Holds the outgoing message during WriteData and the incoming message during ReadData;
        /// OnDataSend and OnDataReceived work on whatever array is stored here, so a send must be
        /// complete before ReadData replaces it.
        /// </summary>
        byte[]              mbytDataBuf;
        int                 mintDataLengthRecv;
        /// <summary>
        /// Number of bytes ReadData is waiting for: four while reading the length prefix, then the
        /// length that prefix announced.
        /// </summary>
        int                 mintExpectedDataLength;
        public string       mstrStatusDetail;
        public int          mi32StatusSendBytes;
        public int          mi32StatusRecvBytes;
        public int          mi32StatusTotalBytes;
        public string       mstrErrorString;
        string              mstrPublicKey;
        public string       mstrNewPublicKey;

        /// <summary>
        /// TickCount of the last receive progress; OnDataReceived moves it forward on every
        /// non-empty chunk, so the read timeout measures idle time rather than total transfer time.
        /// </summary>
        public long mlngDataRecvStartTime;
        /// <summary>
        /// Send counterpart of the receive start time, moved forward by OnDataSend on every
        /// completed chunk.
        /// </summary>
        public long mlngDataSendStartTime;
        int mintDataLengthSent;

        clsHighPerfTimer mcDataTimer;
        /// <summary>
        /// Measured receive rate; it is set only while still zero, and nothing in this class resets
        /// it, so later requests on the same instance keep the first value.
        /// </summary>
        public int mintBytesPerSecond;

		//--------------------------------------------------------------------
		public clsClientThread(string strServerAddress, int intServerPort, int intDataTimeout, string strPublicKey)
		//--------------------------------------------------------------------
		{
            // Timeout in milliseconds, compared against differences of Environment.TickCount in
            // the send and receive wait loops.
            mintDataTimeout = intDataTimeout;
            mstrServerAddress = strServerAddress;
            mintServerPort = intServerPort;
            mi32StatusSendBytes = 0;
            mi32StatusRecvBytes = 0;
            mi32StatusTotalBytes = 0;
            mstrPublicKey = strPublicKey;
            mstrNewPublicKey = "";

            mcDataTimer = new clsHighPerfTimer();

        }
        /// <summary>
        /// Returns the decrypted reply or a failure value. DNS and connect failures return the
        /// error text itself, while failures after connecting return an empty string and leave any
        /// message in mstrErrorString. Each return path closes the socket.
        /// </summary>
        public string SendRequest(string strData, string strRequestName)
        {
            long                                    lngRtrnCode;
            byte[]                                  bData;
            string                                  tmpData;
            string                                  decryptedData;
            byte[]                                  cryptData;
            byte[]                                  dataBuf;
            clsCompress                             cCompress = new clsCompress();
            RSACryptoServiceProvider                rsaProvider = new RSACryptoServiceProvider();
            int                                     encryptType;
            
            TripleDESCryptoServiceProvider          desProvider = new TripleDESCryptoServiceProvider();

            
            
            //clean up any info from last communications
            mi32StatusSendBytes = 0;
            mi32StatusRecvBytes = 0;
            mi32StatusTotalBytes = 0;

            //Generate the DES encryption key and IV for this session
            desProvider.CreateEncryptor();
            

            //Load the public encryption key into RSA provider (encrypt only)
            rsaProvider.FromXmlString(mstrPublicKey);

            

            //Create the stream socket
            mSocket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
            
            
            //Open the connection
            IPHostEntry IPHost;
            try
            {
                // Only an IPv4 entry of the resolved list is taken below.
                IPHost = Dns.GetHostEntry(mstrServerAddress);
            }
            catch (Exception e)
            {
                mSocket.Close();
                mstrErrorString = "Error Conntacting DNS";
                return mstrErrorString;
            }
            IPAddress[] addr = IPHost.AddressList;
                IPAddress address = Array.Find(addr, a => a.AddressFamily == AddressFamily.InterNetwork);


                    IPEndPoint remoteEndPoint = new IPEndPoint(address, mintServerPort);
                    // On failure Connect has already stored the exception text in mstrErrorString,
                    // which is returned directly.
                    lngRtrnCode = Connect(remoteEndPoint);
                    if (lngRtrnCode != 0)
                    {
                        mSocket.Close();
                        return mstrErrorString;
                    }

            
            
            
            //Send the DES encryption key and IV to the TALTEVAN server using the public key
            //Format:  TALTEVAN[DES encryption key byte array in base 64];[DES encryption IV byte array in base 64]
            
            tmpData = "TALTEVAN" + Convert.ToBase64String(desProvider.Key) + ";" + Convert.ToBase64String(desProvider.IV);
            // With the provider's default 24-byte key and 8-byte IV, the Base64 parts are 32 and
            // 12 characters, so this text is 8 + 32 + 1 + 12 = 53 ASCII bytes.
            bData = ASCIIEncoding.ASCII.GetBytes(tmpData);
            // Passing false selects PKCS#1 v1.5 padding, and the whole text goes in one RSA block,
            // so it must fit the key size less 11 bytes; a 1024-bit key allows 117, enough for 53.
            cryptData = rsaProvider.Encrypt(bData,false); //encrypt the DES key

            // This is the only message sealed with RSA; every later payload in both directions
            // uses the Triple DES key and IV sent here.
            lngRtrnCode = WriteData(cryptData);
            if (lngRtrnCode != 0)
            {
                mSocket.Close();
                if (lngRtrnCode == (int)clsError.Code.Timeout)
                {
                    mstrErrorString = "Data Timeout Write";
                }
                return "";
            }

            //Get the servers response
            //In this case we get a 1 if the public key is still current
            //  or a 2 followed by a new public key
            mstrStatusDetail = "Negotiating";

            lngRtrnCode = -1;
            // The reply comes back encrypted under the key and IV just sent.
            bData = ReadData(mintDataTimeout, out lngRtrnCode);
            if (lngRtrnCode != 0)
            {
                mSocket.Close();
                if (lngRtrnCode == (int)clsError.Code.Timeout)
                {
                    mstrErrorString = "Data Timeout";
                }
                return "";
            }

            //Decrypt the data
            dataBuf = DESDecrypt(bData, desProvider.Key, desProvider.IV);
            decryptedData = ASCIIEncoding.ASCII.GetString(dataBuf);

            //The first letter will be a 1 or 2.  If 2 then a new public key will follow
            try
            {
                // Only the first character is read; a non-digit makes int.Parse throw and an empty
                // reply makes Substring throw, and both end the call as a failed negotiation.
                encryptType = int.Parse(decryptedData.Substring(0, 1));
            }
            catch (Exception e)
            {
                mSocket.Close();
                mstrErrorString = "Negotiation Failed " + e.Message;
                return "";
            }

            // Values other than 1 and 2 match no case and the request still goes ahead.
            switch (encryptType)
            {
                case 1:
                    break;
                case 2:                     //A new public key was sent
                    // Everything after the leading 2 is kept for the caller only; mstrPublicKey is
                    // not changed and this request keeps the key and IV already negotiated.
                    mstrNewPublicKey = decryptedData.Substring(1);
                    break;
            }


            //Compress and then encrypt the string
            dataBuf = cCompress.Compress(System.Text.ASCIIEncoding.ASCII.GetBytes(strData));
            // Compression runs before encryption, so the reply is handled in the reverse order:
            // decrypt, then decompress.
            cryptData = DESEncrypt(dataBuf, desProvider.Key, desProvider.IV);


            //Send the actual request
            mstrStatusDetail = "Sending";
            // The progress total for the send is the encrypted size, without the four-byte length
            // prefix.
            mi32StatusTotalBytes = cryptData.Length;

            lngRtrnCode = WriteData(cryptData);
            if (lngRtrnCode != 0)
            {
                mSocket.Close();
                if (lngRtrnCode == (int)clsError.Code.Timeout)
                {
                    mstrErrorString = "Data Timeout Write";
                }
                return "";
            }

            //Get the requests response
            lngRtrnCode = -1;
            // ReadData replaces mi32StatusTotalBytes with the reply length once its prefix
            // arrives.
            bData = ReadData(mintDataTimeout, out lngRtrnCode);
            if (lngRtrnCode != 0)
            {
                mSocket.Close();
                if (lngRtrnCode == (int)clsError.Code.Timeout)
                {
                    mstrErrorString = "Data Timeout";
                }
                return "";
            }

            //Decrypt and then Decompress the data
            cryptData = DESDecrypt(bData, desProvider.Key, desProvider.IV);
            dataBuf = cCompress.Decompress(cryptData);
            
            // ASCII decoding turns each byte above 127 into '?', and strData was encoded the same
            // way above.
            decryptedData = ASCIIEncoding.ASCII.GetString(dataBuf);


            mSocket.Close();
            return decryptedData;
        }
		//--------------------------------------------------------------------
		private byte[] ReadData(int intDataTimeout, out long lngRtrnCode)
		//--------------------------------------------------------------------
		{
			// Reads one framed message: a four-byte length, then that many bytes. Each phase waits
			// until done or until no data has arrived for intDataTimeout milliseconds. Returns the
			// payload with code 0, or null with the timeout or communication-error code.
			try 
			{
                lngRtrnCode = 0;
                mlngDataRecvStartTime = System.Environment.TickCount;

                mintDataLengthRecv = 0;
                // Marshal.SizeOf(int) is 4, so the first phase collects exactly the length prefix.
                mintExpectedDataLength = Marshal.SizeOf(typeof(int));
                mbytDataBuf = new byte[mintExpectedDataLength];
            
                // ReceiveData only starts an asynchronous receive; the loop below waits for
                // OnDataReceived to fill the buffer.
                ReceiveData();

				// Polls every 100 ms; because OnDataReceived moves the start time forward on each
				// chunk, a slow but steady transfer does not time out.
				while (mintDataLengthRecv < mintExpectedDataLength && ((System.Environment.TickCount - mlngDataRecvStartTime) < intDataTimeout))
				{
					System.Threading.Thread.Sleep(100);
				}

				if (mintDataLengthRecv < mintExpectedDataLength)
				{

					lngRtrnCode = (int)clsError.Code.Timeout;
					return null;
				}

                mlngDataRecvStartTime = System.Environment.TickCount;

                mintDataLengthRecv = 0;
                // BitConverter uses the machine's byte order, so both ends must agree; on a
                // little-endian machine the bytes 10 27 00 00 (hex) give 10000.
                mintExpectedDataLength = BitConverter.ToInt32(mbytDataBuf,0);
                // The buffer starts at no more than 4048 bytes and ReceiveData grows it as it
                // fills: for 10000 bytes it goes 4048, 8096, then 10000, so a successful read
                // returns an array of exactly the announced length. A negative length makes this
                // allocation throw, which the catch reports as a communication error.
                mbytDataBuf = new byte[Math.Min(mintExpectedDataLength, 4048)];

                mstrStatusDetail = "Receiving";
                mi32StatusTotalBytes = mintExpectedDataLength;
                
                ReceiveData();

                // The same idle-based wait as the prefix phase, now against the announced length;
                // a length of zero ends it at once and returns an empty array.
                while (mintDataLengthRecv < mintExpectedDataLength && ((System.Environment.TickCount - mlngDataRecvStartTime) < intDataTimeout))
				{
					System.Threading.Thread.Sleep(100);
				}

				if (mintDataLengthRecv < mintExpectedDataLength)
				{

					lngRtrnCode = (int)clsError.Code.Timeout;
					return null;
				}

                return mbytDataBuf;
			}
			catch (Exception e)
			{
                // Any exception becomes CommunicationError, with the message written to the
                // console.
                System.Console.WriteLine(e.Message);
                lngRtrnCode = (int)clsError.Code.CommunicationError;
				return null;
			}
		}
		//--------------------------------------------------------------------
		private long WriteData(byte[] bytDataBuf)
		//--------------------------------------------------------------------
		{
            //Send the packet length first
            byte[] lengthBuffer;
            // Sends the length as four BitConverter bytes, then the body in chunks of at most 4048
            // bytes, each started by OnDataSend after the previous one completes. Returns 0 once
            // every body byte is confirmed, or the timeout code after mintDataTimeout ms without
            // progress.
            int dataLengthSize = bytDataBuf.Length;

            lengthBuffer = BitConverter.GetBytes(dataLengthSize);

            if (pfnSendCallBack == null)
            {
                pfnSendCallBack = new AsyncCallback(OnDataSend);
            }

            // The prefix send has no callback, so its completion is neither awaited nor counted in
            // mintDataLengthSent or mi32StatusSendBytes.
            mSocket.BeginSend(lengthBuffer, 0, lengthBuffer.Length, SocketFlags.None, null, null); // this just sends the size of the buffer we are sending.

            //Now send the actual buffer
            mlngDataSendStartTime = System.Environment.TickCount;

            mintDataLengthSent = 0;
			// OnDataSend reads this shared buffer to queue the remaining chunks.
			mbytDataBuf = bytDataBuf;

            // Example: 10000 bytes go out as 4048, 4048 and 1904, with the second and third parts
            // started from OnDataSend.
            if (bytDataBuf.Length > 4048)
            {
                mSocket.BeginSend(bytDataBuf, 0, 4048, SocketFlags.None, pfnSendCallBack, null);
            }
            else
            {
                mSocket.BeginSend(bytDataBuf, 0, bytDataBuf.Length, SocketFlags.None, pfnSendCallBack, null);
            }

			// Waits in 100 ms steps; the deadline moves forward whenever OnDataSend reports
			// progress.
			while (mintDataLengthSent < bytDataBuf.Length && ((System.Environment.TickCount - mlngDataSendStartTime) < mintDataTimeout))
			{
				System.Threading.Thread.Sleep(100);
			}

			if (mintDataLengthSent < bytDataBuf.Length)
			{
				return (int)clsError.Code.Timeout;
			}

			return 0;
		}
        //--------------------------------------------------------------------
        public void ReceiveData()						// Start waiting for data from the server
		//--------------------------------------------------------------------
		{
			// Starts one asynchronous receive into the free tail of mbytDataBuf. ReadData calls it
			// to start each phase, and OnDataReceived calls it again after each partial chunk.
			try
			{
				if (pfnCallBack == null) 
				{
					pfnCallBack = new AsyncCallback (OnDataReceived);
				}
                mcDataTimer.Start();
                // Grows the buffer only when it is full and the message is not yet complete,
                // doubling but never past the expected length; the long arithmetic keeps the
                // doubling from overflowing int before Math.Min applies.
                if (mintDataLengthRecv == mbytDataBuf.Length && mbytDataBuf.Length < mintExpectedDataLength)
                {
                    Array.Resize(ref mbytDataBuf, (int)Math.Min((long)mintExpectedDataLength, mbytDataBuf.Length * 2L));
                }
				// The offset and count cover only the unfilled part, so successive receives append
				// rather than overwrite.
				mAsynResult = mSocket.BeginReceive (mbytDataBuf, mintDataLengthRecv, mbytDataBuf.Length - mintDataLengthRecv, SocketFlags.None, pfnCallBack, null);
			}
			catch (SocketException se) 
			{
                // A socket error is only recorded; with no receive pending, ReadData waits out its
                // timeout.
                mstrErrorString = se.Message;
			}			
		}
		//--------------------------------------------------------------------
		public void OnDataReceived(IAsyncResult asyn)
		//--------------------------------------------------------------------
		{
            // Completes a receive, adds its byte count and re-arms until the expected length is
            // reached. A zero-byte result, which signals that the peer closed the connection,
            // stops re-arming and leaves ReadData to time out.
            try
            {
                if (mintDataLengthRecv < mintExpectedDataLength)
                {
                    int intRecv = 0;


                    intRecv = mSocket.EndReceive(asyn);
                    mintDataLengthRecv += intRecv;
                    mi32StatusRecvBytes = mintDataLengthRecv;

                    if (intRecv > 0)
                    {
                        mlngDataRecvStartTime = System.Environment.TickCount;
                    }

                    if (mintDataLengthRecv < mintExpectedDataLength && intRecv > 0)
                    {
                        ReceiveData();
                    }

                }

                // The rate is measured once per instance and only for a completed message over
                // 20000 bytes, so the four-byte prefix and small replies are skipped.
                if (mintBytesPerSecond == 0 && mintDataLengthRecv == mintExpectedDataLength)
                {
                    mcDataTimer.Stop();
                    decimal decDuration = ((decimal)mcDataTimer.Duration) / 1000m;

                    if (mintDataLengthRecv > 20000)
                    {
                        // Bytes divided by 100,000,000 is the shortest duration that keeps the
                        // rate under the cap. For example, 50000 bytes give 0.0005, so a duration
                        // of 0.25 yields 200000, while a zero or smaller duration takes the cap
                        // and avoids dividing by zero.
                        decimal decFileSize = ((decimal)mintDataLengthRecv) / 100000000m;

                        if (decDuration > decFileSize)
                        {
                            mintBytesPerSecond = (int)((decimal)mintDataLengthRecv / decDuration);
                        }
                        else
                        {
                            mintBytesPerSecond = 100000000;
                        }
                    }
                }                
            }
            catch (ObjectDisposedException)
            {
                // Raised when the socket was closed while a receive was pending, as when
                // SendRequest gives up after a timeout; it is only logged to an attached debugger.
                System.Diagnostics.Debugger.Log(0, "1", "\nOnDataReceived: Socket has been closed\n");
            }
            catch (System.Net.Sockets.SocketException se)
            {
                mstrErrorString = se.Message;
            }
        }
		//--------------------------------------------------------------------
		public void OnDataSend(IAsyncResult asyn)
		//--------------------------------------------------------------------
		{
			// Completes one body chunk, advances the sent count and the deadline, and queues the
			// next chunk of up to 4048 bytes from mbytDataBuf.
			int intSent=0;

            try
            {
                intSent = mSocket.EndSend(asyn);

                if (intSent > 0)
                {
                    mintDataLengthSent += intSent;
                    mlngDataSendStartTime = System.Environment.TickCount;
                }

                if (mintDataLengthSent < mbytDataBuf.Length)
                {
                    if (mbytDataBuf.Length - mintDataLengthSent > 4048)
                    {
                        mSocket.BeginSend(mbytDataBuf, mintDataLengthSent, 4048, SocketFlags.None, pfnSendCallBack, null);
                    }
                    else
                    {
                        mSocket.BeginSend(mbytDataBuf, mintDataLengthSent, mbytDataBuf.Length - mintDataLengthSent, SocketFlags.None, pfnSendCallBack, null);
                    }
                }

                // Counts body bytes only, since the length prefix was sent without this callback.
                mi32StatusSendBytes += intSent;

            }
            catch
            {
                // Any failure is swallowed; the sent count stops growing, and WriteData returns
                // the timeout code once its wait runs out.
                ;
            }
        }
		//--------------------------------------------------------------------
		public int Connect(IPEndPoint remoteEP)
		//--------------------------------------------------------------------
		{
			try
			{
				// Blocking connect; on failure the full exception text, stack trace included, goes
				// into mstrErrorString and -1 is returned.
				mSocket.Connect(remoteEP);
			}
			catch (System.Exception oError)
			{
				mstrErrorString = oError.ToString() ;
				return -1;
            }
			return 0;
		}
		//--------------------------------------------------------------------
		public void Close()
		//--------------------------------------------------------------------
		{
			mSocket.Close();
        }
        //--------------------------------------------------------------------
        private byte[] DESEncrypt(byte[] bytData, byte[] desKey, byte[] desIV)
        //--------------------------------------------------------------------
        {
            // A fresh provider with the default CBC mode and PKCS7 padding; only the key and IV
            // passed in tie it to the session, and DESDecrypt relies on the same defaults.
            MemoryStream                    mStream = new MemoryStream();
            TripleDESCryptoServiceProvider des = new TripleDESCryptoServiceProvider();
            CryptoStream cStream = new CryptoStream(mStream, des.CreateEncryptor(desKey, desIV), CryptoStreamMode.Write);
            cStream.Write(bytData, 0, bytData.Length);
            // Closing the CryptoStream writes the final padded block, and ToArray still works on
            // the closed MemoryStream; for example, 10 input bytes become 16 bytes, because Triple
            // DES pads to 8-byte blocks.
            cStream.Close();
            mStream.Close();
            return mStream.ToArray();
        }
        //--------------------------------------------------------------------
        private byte[] DESDecrypt(byte[] bytData, byte[] desKey, byte[] desIV)
        //--------------------------------------------------------------------
        {
            MemoryStream                    mStream = new MemoryStream();
            TripleDESCryptoServiceProvider des = new TripleDESCryptoServiceProvider();
            CryptoStream cStream = new CryptoStream(mStream, des.CreateDecryptor(desKey, desIV), CryptoStreamMode.Write);
            cStream.Write(bytData, 0, bytData.Length);
            // Closing checks and removes the padding, so a wrong key or truncated data typically
            // throws a CryptographicException here, which propagates out of SendRequest.
            cStream.Close();
            mStream.Close();
            return mStream.ToArray();
        }

    }
}
