using System;
using Microsoft.SqlServer.Server;
using System.Collections;

public class CTest2
{
    [Microsoft.SqlServer.Server.SqlFunction(
        Name = "GetNumbers",
        FillRowMethodName = "FillRow",
        TableDefinition = "num int"
    )]
    public static IEnumerable InitMethod()
    {
        // This could be replaced with a method that uses yield to create 
        // the enumeration.
        return new int[5] {1, 22, 333, 4444, 55555};
    }

    public static void FillRow(Object obj, out int intCol)
    {
        // Each array element arrives boxed as one row object.
        intCol = (int) obj;
    }
}
