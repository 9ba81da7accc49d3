// Iterative Enumerator TVF
using System;
using System.Collections;
using System.Data.SqlTypes;
using System.Globalization;
using System.Data.Sql;
using System.Collections.Generic;
using Microsoft.SqlServer.Server;

/// <summary>
/// Enumerates the twelve months of one culture, and the instance itself is returned as Current, so
/// FillRow reads the month counter directly.
/// </summary>
public class CTest: IEnumerator, IEnumerable
{
    private int m_iMonth;
    private DateTimeFormatInfo m_DateTimeFormatInfo;

    public static readonly int x_MonthsInYear = 12;

    //ctor
    public CTest(string strCultureName)
    {
        m_iMonth = 0;
        // The CultureInfo constructor throws for an unknown culture name, so the function fails
        // when called instead of returning an empty table.
        m_DateTimeFormatInfo = DateTimeFormatInfo.GetInstance(new
          CultureInfo(strCultureName));
    }
      
    public IEnumerator GetEnumerator()
    {
        return this;
    }

    public bool MoveNext()
    {
        // Compares first and then increments, so calls that see 0 to 11 move the counter to 1 to
        // 12 and FillRow gets 1-based months, while the thirteenth call returns false.
        return x_MonthsInYear != m_iMonth++;
    }

    public Object Current
    {
        get
        {
            return this;
        }
    }

    public void Reset()
    {
        m_iMonth = 0;
    }

    [SqlFunction(FillRowMethodName="FillRow", TableDefinition="MonthInt int, MonthStr nvarchar(100), MonthAbbrev nvarchar(20)")]
    public static IEnumerable InitMethod(string strCultureName)
    {
        return new CTest(strCultureName);
    }

    public static void FillRow(Object obj, out int iMonth, out string strMonth, out string strAbbreviatedMonth)
    {
        CTest ctest = (CTest) obj;
        iMonth = ctest.m_iMonth;
        // Subtracting one maps the 1-based counter to the zero-based arrays, so month 1 reads
        // MonthNames[0], and the thirteenth array entry is never reached.
        strMonth = ctest.m_DateTimeFormatInfo.MonthNames[iMonth - 1];
        strAbbreviatedMonth = ctest.m_DateTimeFormatInfo.AbbreviatedMonthNames[iMonth - 1];
    }

}
