/*
 * Describes one call parameter: its name and value, its .NET type, its SAL data type, and whether
 * it is passed by reference.
 */
using System;
using Elmerio.TD.DotNetExplorer.GAIL.Serializer;
using SalCDK;

namespace Elmerio.TD.DotNetExplorer.GAIL.Serializer
{
	#region Interface
	public interface IParameter
	{
		string Name
		{
			get;
			set;
		}
		object Value
		{
			get;
			set;
		}
		Type NETType
		{
			get;
			set;
		}
		SalDataType SalType
		{
			get;
			set;
		}
		bool IsByReference
		{
			get;
			set;
		}
	}
	#endregion


}
