/*
 * Holds SOAP headers for DBPipe calls in one shared instance. SetRequestHeader stores a value with
 * a send count. AddRequestHeaders writes the stored headers into each outgoing message and counts
 * them down. KeepResponseHeaders replaces the queue of the last response's headers, which
 * DbPipeFetchResponseHeader hands out one by one. Every member that touches the collections locks
 * the instance, so calls from different threads do not interleave on it.
 */
using System.Collections.Generic;
using System.ServiceModel.Channels;

namespace Elmerio.TD.Runtime.Wcf.Provider
{
    /// <summary>
    /// The SOAP headers a program sends with its DBPipe requests, and those the last response
    /// brought back, which it fetches one at a time.
    /// </summary>
    public class DbPipeHeaderContainer
    {
        public const string HeaderNamespace = "http://tempuri.org/";
        private const string AddressingNamespace = "http://www.w3.org/2005/08/addressing";

        /// <summary>
        /// The one instance handed out through HeaderInfo.
        /// </summary>
        private static readonly DbPipeHeaderContainer headerInfo = new DbPipeHeaderContainer();

        /// <summary>
        /// Maps a header name to its value and remaining send count. A count of 0 or less means the
        /// header is sent on every request.
        /// </summary>
        private readonly Dictionary<string, KeyValuePair<string, long>> requestHeaders = new Dictionary<string, KeyValuePair<string, long>>();
        /// <summary>
        /// Parallel queues: entry n of responseHeaderTexts is the outer XML of entry n of
        /// responseHeaders, so both are filled and emptied together.
        /// </summary>
        private readonly Queue<MessageHeaderInfo> responseHeaders = new Queue<MessageHeaderInfo>();
        private readonly Queue<string> responseHeaderTexts = new Queue<string>();

        public static DbPipeHeaderContainer HeaderInfo
        {
            get { return headerInfo; }
        }

        /// <summary>
        /// Sends the header with the next numSendSchedule requests, or with every request when it
        /// is 0 or less. Returns the value the header had before, or an empty string.
        /// </summary>
        public string SetRequestHeader(string strHeaderKey, string strHeaderValue, long numSendSchedule)
        {
            lock (this)
            {
                KeyValuePair<string, long> previous;
                // For a new key TryGetValue leaves a default pair, whose null Key yields the empty
                // string.
                requestHeaders.TryGetValue(strHeaderKey, out previous);
                requestHeaders[strHeaderKey] = new KeyValuePair<string, long>(strHeaderValue, numSendSchedule);
                return previous.Key ?? string.Empty;
            }
        }

        /// <summary>Takes the next header of the last response; False when none is left.</summary>
        public bool DbPipeFetchResponseHeader(ref string strHeader, ref string strActor, ref bool bIsReferenceParameter, ref bool bMustUnderstand, ref string strName, ref string strNamespace, ref bool bIsRelay)
        {
            lock (this)
            {
                if (responseHeaders.Count == 0) return false;
                MessageHeaderInfo header = responseHeaders.Dequeue();
                strHeader = responseHeaderTexts.Dequeue();
                strActor = header.Actor;
                bIsReferenceParameter = header.IsReferenceParameter;
                bMustUnderstand = header.MustUnderstand;
                strName = header.Name;
                strNamespace = header.Namespace;
                bIsRelay = header.Relay;
                return true;
            }
        }

        internal void AddRequestHeaders(MessageHeaders headers)
        {
            lock (this)
            {
                // The keys are copied first because entries are removed or replaced inside the
                // loop, which would break enumeration over the dictionary itself.
                foreach (string key in new List<string>(requestHeaders.Keys))
                {
                    KeyValuePair<string, long> entry = requestHeaders[key];
                    headers.Add(MessageHeader.CreateHeader(key, HeaderNamespace, entry.Key));
                    // A count of 2 sends the header now and becomes 1; the next request sends it
                    // again and removes it.
                    if (entry.Value == 1) requestHeaders.Remove(key);
                    else if (entry.Value > 1) requestHeaders[key] = new KeyValuePair<string, long>(entry.Key, entry.Value - 1);
                }
            }
        }

        internal void KeepResponseHeaders(MessageHeaders headers)
        {
            lock (this)
            {
                // Clearing first leaves only the latest response's headers, even when that
                // response has none or headers is null.
                responseHeaders.Clear();
                responseHeaderTexts.Clear();
                for (int i = 0; headers != null && i < headers.Count; i++)
                {
                    // WS-Addressing headers are skipped, so only the service's own headers reach
                    // the program.
                    if (headers[i].Namespace == AddressingNamespace) continue;
                    responseHeaders.Enqueue(headers[i]);
                    responseHeaderTexts.Enqueue(headers.GetReaderAtHeader(i).ReadOuterXml());
                }
            }
        }
    }
}
