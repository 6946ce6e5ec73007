/*
 * Captures a .NET enum type's members as name/value pairs and turns them either into a SAL enum
 * for the generated proxy or into an enumeration element of the symbol XML. The constructor reads
 * all members once, and GetSalEnum and EmitSymbolInfo only read the stored list. Nested types get
 * a display name from Utils.GetNestedName, while the SAL symbol is the full name made
 * identifier-safe by Utils.ConvertToTDString.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using SalCDK;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
    public class GEnum : IGEnum, ISymbolEmitter
    {

        public string Name { get; set; }
        public string FullName { get; set; }
        public IGAssembly Assembly { get; set; }
        public Type InternalObjectType { get;set;}
        public List<EnumItem> EnumItems { get; set;}

        public GEnum(IGAssembly assembly, Type type)
        {
            this.Assembly = assembly;
            this.Name = type.Name;
            this.FullName = type.FullName;
            InternalObjectType = type;
            // A nested enum such as Ns.Outer+Inner is shown as Outer/Inner.
            if (FullName.Contains("+"))
            {
                Name = Utils.GetNestedName(Name, FullName);
            }

            #region set the enum List
            // Names and values are paired by index, so this relies on Enum.GetNames and
            // Enum.GetValues returning the members in the same order.
            string[] enumNames = Enum.GetNames(type);
            EnumItems = new List<EnumItem>();
            int enumCounter = 0;
            Array enumValuesArray = Enum.GetValues(type);

            foreach (Object o in enumValuesArray)
            {
                // The member value is converted through its underlying type and kept as an int,
                // e.g. 3 stays 3 and -1 stays -1.
                int itemValue = Enum.GetUnderlyingType(type) == typeof(ulong)
                    ? unchecked((int)Convert.ToUInt64(o))
                    : unchecked((int)Convert.ToInt64(o));
                string itemName = enumNames[enumCounter];
                EnumItem enumItem = new EnumItem(itemName, itemValue);
                EnumItems.Add(enumItem);
                enumCounter++;
            }

            #endregion
        }

/// <summary>
/// Builds the SAL enum named after the converted full name, e.g. Ns.Outer+Inner becomes
/// Ns_Outer_Inner.
/// </summary>
public CSalEnum GetSalEnum()
        {
	    var fullName = FullName;
            CSalEnum salEnum = new CSalEnum(Utils.ConvertToTDString(fullName));

            #region loop through enum items and add them to the sal enum item
            string enumItemName = string.Empty;
            foreach (EnumItem item in EnumItems)
            {
                enumItemName = item.mItemName;
                // A member name that Common.IsReserveWord flags gets a trailing underscore, e.g. X
                // becomes X_, so it can serve as a SAL identifier.
                if (Common.IsReserveWord(enumItemName))
                {
                    enumItemName = enumItemName + "_";
                }

                salEnum.AddItem(enumItemName, item.mItemValue);
            }
            #endregion

            return salEnum;

        }


        


        /// <summary>
        /// Writes the display name, namespace and SAL symbol, then one enumvalue per member with
        /// its plain .NET name, without the reserved-word suffix, and its decimal int value.
        /// </summary>
        public void EmitSymbolInfo(XmlWriter writer)
        {

            writer.WriteStartElement("enumeration");
            writer.WriteAttributeString("name",this.Name);
            writer.WriteAttributeString("namespace", this.InternalObjectType.Namespace);
            writer.WriteAttributeString("symbol", Utils.ConvertToTDString(this.FullName));


            Type internalObjectType = InternalObjectType;

            for (int i=0;i<EnumItems.Count;i++)
            {
                EnumItem item = EnumItems[i];
                string value = item.mItemValue.ToString();
                writer.WriteString(Environment.NewLine);
                writer.WriteStartElement("enumvalue");
                writer.WriteAttributeString("name", item.mItemName);
                writer.WriteAttributeString("value", value);
                writer.WriteEndElement();
            }
            writer.WriteString(Environment.NewLine);
            writer.WriteEndElement();
        }
    }

}
