/*
 * Dual COM interface that COpenShirobon exposes by default. Clients set the search properties,
 * then call openShirobon; clearCondition empties the string conditions between searches, leaving
 * nKuid and nIkaYakkyoku in place.
 */
using System;
using System.Runtime.InteropServices;

namespace openShirobon
{

	[ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Guid("AE77769C-8F25-428f-A53C-241AF256D777")]
    public interface IOpenShirobon
    {
        int nKuid
        {
            get;
            set;
        }

        string strName
        {
            get;
            set;
        }

        string strKubun
        {
            get;
            set;
        }

        string strYJCode
        {
            get;
            set;
        }

        string strPelsaliaCode
        {
            get;
            set;
        }

        int nIkaYakkyoku
        {
            get;
            set;
        }

		void clearCondition();
		void openShirobon();
	}
}
