/*
 * When the connection's provider is OleDb, rewrites named parameters such as @id into OleDb's
 * positional ? markers; for any other provider the query comes back unchanged.
 */
using System;
using System.Text.RegularExpressions;

using VBA;
using dalnoNex.DAL;

namespace dalnoNex.DAL
{
	class CAdaptSqlQuery
	{
		public static string  AdaptSqlStatement(CDALConnection cn, string sSqlQuery)
		{
			if( cn.ProviderType == Constants.ProviderTypes.OleDb )
			{
                string retVal = sSqlQuery;
				Regex pattern = new Regex(@"[@]\w+(?=\s|$|[,]|[)])");
				MatchCollection mc = pattern.Matches(sSqlQuery);
                foreach (Match ItemMatch in mc)
                {
                    string sParamName = ItemMatch.ToString();
                    // A match is skipped when a second @ sits before it (as in @@x); otherwise
                    // every standalone occurrence of that name becomes ?, so "a=@a AND b=@b"
                    // becomes "a=? AND b=?".
                    if (retVal.IndexOf("@" + sParamName) == -1)
                    {
                        retVal = Regex.Replace(retVal, Regex.Escape(sParamName) + @"(?!\w)", "?");
                    }
                }
                return retVal;

			}
			else
			{
				return sSqlQuery;
			}
		}
	}
}
