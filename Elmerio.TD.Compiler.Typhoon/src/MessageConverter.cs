/*
 * Loads the table of known messages from an embedded XML resource into a static dictionary keyed
 * by message number. It then answers whether a message exists, whether it is supported for a given
 * control type, and which runtime event stands for it. Initialize must run before ValidateMessage;
 * otherwise every lookup reports the message as missing. Results come back through ref parameters,
 * and some paths leave them as the caller set them.
 */
using System.Collections.Generic;
using System.Xml;
using System.IO;

namespace Elmerio.TD.Compiler.Typhoon
{
    public class MessageConverter
    {
        /// <summary>
        /// Shared by all callers; a second Initialize overwrites entries that have the same number
        /// rather than failing.
        /// </summary>
        static Dictionary<int, SalMessage> mValidMessages = new Dictionary<int, SalMessage>();

        public static void Initialize()
        {
            // process file
            using (StringReader reader = new StringReader(Resources.valid_sal_messages))
            {
                XmlDocument doc = new XmlDocument();
                doc.Load(reader);

                XmlNodeList msgList = doc.GetElementsByTagName("message");
                foreach (XmlNode nMsg in msgList)
                {
                    SalMessage msg = new SalMessage();

                    // name and runtimeevent are required: a missing one throws and stops the rest
                    // of the file from loading.
                    string salMsgName = nMsg.Attributes["name"].Value;
                    msg.SalMsgName = salMsgName;

                    if (nMsg.Attributes["msgnum"] != null)
                    {
                        msg.MsgNum = int.Parse(nMsg.Attributes["msgnum"].Value);
                    }
                    else
                    {
                        // Messages without msgnum all share key 0, so only the last of them stays
                        // in the table.
                        msg.MsgNum = 0;
                    }

                    msg.DefaultRuntimeEvent = nMsg.Attributes["runtimeevent"].Value;
                    msg.SupportedWindowTypes = new List<SalMessage.SupportedWindowType>();

                    if (nMsg.HasChildNodes)
                    {
                        // Window types are read only from the children of the first child element;
                        // their runtimeevent attribute is optional.
                        XmlNodeList nWindowTypeElements = nMsg.FirstChild.ChildNodes;
                        foreach (XmlNode nWindowType in nWindowTypeElements)
                        {
                            string typeString = nWindowType.Attributes["enum"].Value;
                            var attrib = nWindowType.Attributes["runtimeevent"];
                            string evt = attrib == null ? null : attrib.Value;
                            msg.SupportedWindowTypes.Add(new SalMessage.SupportedWindowType() { WindowType = Datatype.Parse(typeString), RuntimeEvent = evt });
                        }
                    }

                    mValidMessages[msg.MsgNum] = msg;
                }
            }
        }

        public static void ValidateMessage(int msgNumber, Datatype controlType, ref bool msgExists, ref bool isSupported, ref string equivEvent, ref string samMsgName, int hItem)
        {
            SalMessage message;
            if (mValidMessages.TryGetValue(msgNumber, out message))
            {
                msgExists = true;
                samMsgName = message.SalMsgName;

                // Generic window types and NoneVoid are supported for every message and use the
                // default event.
                if (controlType == Datatype.AnyWindow || controlType == Datatype.GeneralWindow || controlType == Datatype.NoneVoid)
                {
                    isSupported = true;
                    equivEvent = message.DefaultRuntimeEvent;
                }
                else if (message.SupportedWindowTypes.Count == 0)
                {
                    if (controlType.IsWindow)
                    {
                        isSupported = false;
                        equivEvent = message.DefaultRuntimeEvent;
                    }
                }
                else if (msgNumber == 8193 || msgNumber == 8194 || msgNumber == 8195)
                {
                    isSupported = false;
                    equivEvent = message.DefaultRuntimeEvent;
                }
                else
                {
                    equivEvent = message.DefaultRuntimeEvent;
                    // The first listed type the control descends from wins, and an empty event for
                    // it falls back to the default. If none matches, isSupported keeps the
                    // caller's value.
                    foreach (var wt in message.SupportedWindowTypes)
                    {
                        if (controlType.IsDescendantOf(wt.WindowType))
                        {
                            isSupported = true;
                            equivEvent = string.IsNullOrEmpty(wt.RuntimeEvent) ? message.DefaultRuntimeEvent : wt.RuntimeEvent;
                            break;
                        }
                    }
                }
            }
            else
            {
                msgExists = false;
                isSupported = false;
                equivEvent = "";
            }                        
        }

        /// <summary>
        /// Gives the same answer as a key lookup, since each entry is stored under its own MsgNum,
        /// but scans every value instead.
        /// </summary>
        private static bool FindMsgByNum(int msgNum)
        {
            foreach (SalMessage message in mValidMessages.Values)
            {
                if (message.MsgNum == msgNum)
                {
                    return true;
                }
            }

            return false;
        }
    }

    public class SalMessage
    {
        public string DefaultRuntimeEvent { get; set; }

        public IList<SupportedWindowType> SupportedWindowTypes { get; set; }
        
        public int MsgNum { get; set; }
        
        public string SalMsgName { get; set; }

        public SalMessage()
        {
        }

        public class SupportedWindowType 
        {
            public Datatype WindowType { get; set; }
            public string RuntimeEvent { get; set; }
        }
    }
}
