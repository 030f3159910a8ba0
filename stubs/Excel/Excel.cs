// Stand-in for Microsoft.Office.Interop.Excel (Excel, a host program that can't be had here).
// Opens real .xlsx workbooks read-only through ExcelDataReader; only the members the command-line
// client calls. Application and UsedRange are handed out as COM objects (Mono's own
// COM-callable wrappers), so Marshal.ReleaseComObject accepts them as it does in Excel.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using ExcelDataReader;

namespace Microsoft.Office.Interop.Excel
{
    [ComImport, Guid("000208D5-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface _Application
    {
        Workbooks Workbooks { get; }
        void Quit();
    }

    [ComImport, Guid("000208D5-0000-0000-C000-000000000047"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), CoClass(typeof(ApplicationClass))]
    public interface Application : _Application { }

    [ComImport, Guid("00024500-0000-0000-C000-000000000046"), ClassInterface(ClassInterfaceType.None)]
    public class ApplicationClass { }

    [ComImport, Guid("000208DB-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface Workbooks
    {
        Workbook Open(string Filename, object UpdateLinks, object ReadOnly, object Format, object Password, object WriteResPassword, object IgnoreReadOnlyRecommended, object Origin, object Delimiter, object Editable, object Notify, object Converter, object AddToMru, object Local, object CorruptLoad);
    }

    [ComImport, Guid("000208DA-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface Workbook
    {
        Sheets Worksheets { get; }
        void Close(object SaveChanges, object Filename, object RouteWorkbook);
    }

    [ComImport, Guid("000208D7-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface Sheets
    {
        int Count { get; }
        object this[int Index] { get; }
    }

    [ComImport, Guid("000208D8-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface Worksheet
    {
        string Name { get; }
        Range UsedRange { get; }
        Range Cells { get; }
    }

    [ComImport, Guid("00020846-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface Range
    {
        Range Rows { get; }
        Range Cells { get; }
        int Count { get; }
        object Value2 { get; }
        object this[int RowIndex, int ColumnIndex] { get; }
    }

    [ComImport, Guid("00020846-0000-0000-C000-000000000047"), ClassInterface(ClassInterfaceType.None)]
    public class RangeClass { }

    /// <summary>
    /// Hands out the stand-in's objects as COM objects: new Application() creates the managed
    /// ExcelApplication behind ApplicationClass, and a range is wrapped the same way.
    /// </summary>
    internal static class ComWrapper
    {
        [ModuleInitializer]
        internal static void Register()
        {
            var callbacks = (Hashtable)typeof(ExtensibleClassFactory).GetField("hashtable", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            callbacks[typeof(ApplicationClass)] = (ObjectCreationDelegate)(outer => Marshal.GetIUnknownForObject(new ExcelApplication()));
        }

        internal static Range Wrap(Range range)
        {
            return (Range)Marshal.GetTypedObjectForIUnknown(Marshal.GetIUnknownForObject(range), typeof(RangeClass));
        }
    }

    internal class ExcelApplication : Application
    {
        public Workbooks Workbooks { get; } = new ExcelWorkbooks();

        /// <summary>
        /// Does nothing in this stub, unlike Excel, where Quit closes the application.
        /// </summary>
        public void Quit()
        {
        }
    }

    internal class ExcelWorkbooks : Workbooks
    {
        /// <summary>
        /// Every argument except Filename is ignored here, unlike Excel, and all sheets of the file
        /// are read into memory at once.
        /// </summary>
        public Workbook Open(string Filename, object UpdateLinks, object ReadOnly, object Format, object Password, object WriteResPassword, object IgnoreReadOnlyRecommended, object Origin, object Delimiter, object Editable, object Notify, object Converter, object AddToMru, object Local, object CorruptLoad)
        {
            var sheets = new ExcelSheets();
            using (var stream = File.Open(Filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            using (var reader = ExcelReaderFactory.CreateReader(stream))
            {
                do
                {
                    var rows = new List<object[]>();
                    while (reader.Read())
                    {
                        var row = new object[reader.FieldCount];
                        for (int column = 0; column < row.Length; column++)
                        {
                            row[column] = reader.GetValue(column);
                        }
                        rows.Add(row);
                    }
                    sheets.Items.Add(new ExcelWorksheet(reader.Name, rows));
                } while (reader.NextResult());
            }
            return new ExcelWorkbook(sheets);
        }
    }

    internal class ExcelWorkbook : Workbook
    {
        public ExcelWorkbook(Sheets worksheets)
        {
            Worksheets = worksheets;
        }

        public Sheets Worksheets { get; }

        /// <summary>
        /// Does nothing in this stub, whereas Excel closes the workbook.
        /// </summary>
        public void Close(object SaveChanges, object Filename, object RouteWorkbook)
        {
        }
    }

    internal class ExcelSheets : Sheets
    {
        public readonly List<Worksheet> Items = new List<Worksheet>();

        public int Count => Items.Count;

        // 1-based, as in Excel
        public object this[int Index] => Items[Index - 1];
    }

    internal class ExcelWorksheet : Worksheet
    {
        private readonly List<object[]> _rows;

        public ExcelWorksheet(string name, List<object[]> rows)
        {
            Name = name;
            _rows = rows;
        }

        public string Name { get; }

        public Range UsedRange => ComWrapper.Wrap(Cells);

        public Range Cells => new ExcelRange(_rows, 1, 1, _rows.Count);
    }

    /// <summary>
    /// Cells from (Row, Column) on, 1-based; RowCount rows.
    /// </summary>
    internal class ExcelRange : Range
    {
        private readonly List<object[]> _rows;
        private readonly int _row, _column, _rowCount;

        public ExcelRange(List<object[]> rows, int row, int column, int rowCount)
        {
            _rows = rows;
            _row = row;
            _column = column;
            _rowCount = rowCount;
        }

        /// <summary>
        /// Rows and Cells hand back this same range here, while in Excel they give the range as
        /// rows and as cells respectively.
        /// </summary>
        public Range Rows => this;

        public Range Cells => this;

        /// <summary>
        /// The number of rows here, whereas Excel's Range.Count counts cells, so Cells.Count
        /// differs for ranges wider than one column.
        /// </summary>
        public int Count => _rowCount;

        /// <summary>
        /// A multi-cell range yields only its top-left value in this stub, while Excel returns a
        /// two-dimensional array.
        /// </summary>
        public object Value2
        {
            get
            {
                if (_row > _rows.Count || _column > _rows[_row - 1].Length)
                {
                    return null;
                }
                return _rows[_row - 1][_column - 1];
            }
        }

        public object this[int RowIndex, int ColumnIndex] => new ExcelRange(_rows, _row + RowIndex - 1, _column + ColumnIndex - 1, 1);
    }
}

namespace System.Runtime.CompilerServices
{
    [AttributeUsage(AttributeTargets.Method, Inherited = false)]
    internal sealed class ModuleInitializerAttribute : Attribute { }
}
