// Iterative Enumerator TVF
using System;
using System.Collections;
using System.Data.SqlTypes;
using System.Data.Sql;
using System.Collections.Generic;
using Microsoft.SqlServer.Server;

/// <summary>
/// Serves as both the sequence and its own cursor, so SQL Server reads each row's values from this
/// same object through FillRow.
/// </summary>
public class FData : IEnumerator, IEnumerable
{
    int previous_;
    int current_;
    int count_;
    int maxCount_;

    internal
    FData(int preStart, int start, int count)
    {
        previous_ = preStart;
        current_ = start;
        maxCount_ = count;
        count_ = 0;
    }

    public
    IEnumerator GetEnumerator()
    {
        return this;
    }

    public bool
    MoveNext()
    {
        // The first call leaves the seed pair as row one, and later calls advance one step; for
        // example, seeds 0 and 1 give current 1, 2, 3, 5 with previous 1, 1, 2, 3.
        if (count_ != 0)
        {
            int next = current_;
            current_ = current_ + previous_;
            previous_ = next;
        }
        
        // The count reaching maxCount_ plus one ends iteration, so exactly maxCount_ rows are
        // produced, and a zero or negative count yields none.
        count_++;

        // Should we stop iterating.
        if (count_ > maxCount_)
        {
            return false;
        }

        // continue to next count.
        return true;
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
        // Only the counter is cleared, and current_ and previous_ keep their advanced values, so a
        // restart continues the sequence instead of repeating the seeds.
        count_ = 0;
    }

    [SqlFunction(FillRowMethodName="FillRow", TableDefinition="next int, prev int")]
    public static
    IEnumerable Fibonacci(int a, int b, int c)
    {
       // a seeds previous, b seeds current, and c is the number of rows.
       return new FData(a,b,c);
    }

    public static
    void FillRow(Object obj, out int nextout, out int prevout)
    {
        FData stream = (FData)obj;

        nextout = stream.current_;
        prevout = stream.previous_;
    }
}//define enumerator
