/*
 * Plain record of three strings: extension number, name and a full-character name.
 */
using System;

#pragma warning disable 1591
namespace OandM
{
	public struct AllExtNamesDef
	{
		public String ExtNo;
		public String Name;
		public String NameFullChar;
	}
}
