/*
 * Describes one call argument by name, value, .NET type and SAL type; whichever type the caller
 * supplies, the other one is looked up through TypeMap. IsByReference is left for callers to set.
 */
using System;
using SalCDK;

namespace Elmerio.TD.DotNetExplorer.GAIL.Serializer
{
    public class Parameter
    {
        public string Name { get; set; }
        public object Value { get; set; }
        public Type NETType { get; set; }
        public SalDataType SalType { get; set; }
        public bool IsByReference { get; set; }

        public Parameter(string name, object value, Type netType)
        {
            this.Name = name;
            this.Value = value;
            this.NETType = netType;
            SalType = TypeMap.ToSalType(netType);
        }

        public Parameter(string name, object value, SalDataType salType)
        {
            this.Name = name;
            this.Value = value;
            this.SalType = salType;
            NETType = TypeMap.ToNETType(salType);
        }
    }
}
