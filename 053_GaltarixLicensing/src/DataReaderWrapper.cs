/*
 * Wraps an IDataReader so columns can be read by name through typed, null-aware and
 * enum-converting helpers, while the standard interface members pass straight through. Every
 * member ends in a call to the wrapped reader. The by-name helpers resolve the column through
 * GetOrdinal, which turns a failed lookup into an error listing the available columns. Date-time
 * reads are tagged as UTC, the nullable helpers turn DBNull into null, and ColumnExists lets a
 * caller probe for an optional column without an exception.
 */
using System;
using System.Data;

namespace Galtarix.Licensing {
  internal class DataReaderWrapper: IDataReader {

    /// <summary>
    /// Reader that every member delegates to; Close and Dispose are forwarded, so disposing the
    /// wrapper also disposes it.
    /// </summary>
    private readonly IDataReader di;

#region Constructors

    internal DataReaderWrapper(IDataReader reader) {
      di = reader;
    }

#endregion

#region IDataReader Members

    public void Close() { di.Close(); }

    public DataTable GetSchemaTable() {
      return di.GetSchemaTable();
    }

    public bool NextResult() {
      return di.NextResult();
    }

    public bool Read() {
      return di.Read();
    }

    public int Depth { get { return di.Depth; } }

    public bool IsClosed { get { return di.IsClosed; } }

    public int RecordsAffected { get { return di.RecordsAffected; } }

#region IDataRecord Members

    public bool GetBoolean(int ordinal) {
      return di.GetBoolean(ordinal);
    }

    public bool GetBooleanByName(string name) {
      int ordinal = GetOrdinal(name);
      return di.GetBoolean( ordinal );
    }

    /// <summary>
    /// Reads through the string indexer rather than GetOrdinal, so an unknown name raises the
    /// reader's own error. The boxed value is unboxed directly, so the column must hold a bool;
    /// DBNull gives null.
    /// </summary>
    public bool? GetNullableBoolean(string name) {
      var value = di[name];
      if (value == DBNull.Value) {
        return null;
      }
      return (bool)value;
    }

    public byte GetByte(int ordinal) {
      return di.GetByte(ordinal);
    }

    public long GetBytes(int ordinal, long dataOffset, byte[] buffer, int bufferOffset, int length) {
      return di.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length);
    }

    public char GetChar(int ordinal) {
      return di.GetChar(ordinal);
    }

    public long GetChars(int ordinal, long dataOffset, char[] buffer, int bufferOffset, int length) {
      return di.GetChars(ordinal, dataOffset, buffer, bufferOffset, length);
    }

    public Guid GetGuid(int ordinal) {
      return di.GetGuid(ordinal);
    }

    public Guid GetGuidByName(string name) {
      int ordinal = GetOrdinal(name);
      return di.GetGuid( ordinal );
    }

    public short GetInt16(int ordinal) {
      return di.GetInt16(ordinal);
    }

    public int GetInt32(int ordinal) {
      return di.GetInt32(ordinal);
    }

    public int GetInt32ByName(string name) {
      int ordinal = GetOrdinal(name);
      return di.GetInt32( ordinal );
    }

    public long GetInt64(int ordinal) {
      return di.GetInt64(ordinal);
    }

    public long GetInt64ByName( string name ) {
      int ordinal = GetOrdinal( name );
      return di.GetInt64( ordinal );
    }

    /// <summary>
    /// Same pattern as GetNullableBoolean: the boxed value must be exactly a long, so an int
    /// column, for example, throws InvalidCastException instead of widening.
    /// </summary>
    public long? GetNullableInt64( string name ) {
      var value = di[name];
      if( value == DBNull.Value ) {
        return null;
      }
      return (long)value;
    }

    /// <summary>
    /// Unboxing to an enum requires the stored value to be of the enum's underlying integer type,
    /// and no range check is made, so an undefined number yields an unnamed enum value.
    /// </summary>
    public global::Galtarix.Licensing.SharedData.LicenseActivationData.DbEngineEditionEnum GetDbEngineEdition( string name ) {
      return (global::Galtarix.Licensing.SharedData.LicenseActivationData.DbEngineEditionEnum)di[name];
    }

    public global::Galtarix.Licensing.SharedData.LicenseActivationData.DbProductVersionEnum GetDbProductVersion( string name ) {
      // The column text must parse as a Version with at least major and minor parts, or the
      // constructor throws; for example "11.0.2100.60" has major 11 and maps to the later member
      // below, and majors under 10 stay Unknown.
      var version = new Version( di[name].ToString() );
      var retval = global::Galtarix.Licensing.SharedData.LicenseActivationData.DbProductVersionEnum.Unknown;
      if( version.Major == 10 ) { // SQL Server 2008x
        retval = global::Galtarix.Licensing.SharedData.LicenseActivationData.DbProductVersionEnum.SqlServer2008;
      }
      else if( version.Major > 10 ) {
        retval = global::Galtarix.Licensing.SharedData.LicenseActivationData.DbProductVersionEnum.SqlServer2012;
      }
      return retval;
    }

    public global::Galtarix.Licensing.SharedData.VolumeType GetVolumeType( string name ) {
      return (global::Galtarix.Licensing.SharedData.VolumeType)di[name];
    }

    public DateTime GetDateTime(int ordinal) {
      // SpecifyKind only relabels the value as UTC; the clock time read from the column is not
      // shifted.
      return DateTime.SpecifyKind( di.GetDateTime( ordinal ), DateTimeKind.Utc );
    }

    public IDataReader GetData( int i ) {
      return di.GetData( i );
    }

    public DateTime GetUtcDateTimeByName( string name ) {
      int ordinal = GetOrdinal( name );
      return DateTime.SpecifyKind( di.GetDateTime( ordinal ), DateTimeKind.Utc );
    }

    /// <summary>
    /// Routes through GetDateTime, so a non-null result is also marked UTC.
    /// </summary>
    public DateTime? GetNullableDateTime( string name ) {
      int ordinal = GetOrdinal( name );
      if( IsDBNull( ordinal ) ) {
        return null;
      }
      return GetDateTime( ordinal );
    }

    public string GetString( int ordinal ) {
      return di.GetString( ordinal );
    }

    /// <summary>
    /// Checks for DBNull first, so a null column returns null and never reaches GetString.
    /// </summary>
    public string GetStringOrNull( string name ) {
      int ordinal = GetOrdinal( name );
      if( IsDBNull( ordinal ) ) {
        return null;
      }
      return GetString( ordinal );
    }

    public object GetValue(int ordinal) {
      return di.GetValue(ordinal);
    }

    public int GetValues(object[] values) {
      return di.GetValues(values);
    }

    public bool IsDBNull(int ordinal) {
      return di.IsDBNull(ordinal);
    }

    public bool IsDBNullByName(string name) {
      int ordinal = GetOrdinal( name );
      return di.IsDBNull( ordinal );
    }

    public int FieldCount { get { return di.FieldCount; } }

    public object this[int ordinal] { get { return di[ordinal]; } }

    public object this[string name] { get { return di[name]; } }

    public decimal GetDecimal(int ordinal) {
      return di.GetDecimal(ordinal);
    }

    public double GetDouble(int ordinal) {
      return di.GetDouble(ordinal);
    }

    public float GetFloat(int ordinal) {
      return di.GetFloat(ordinal);
    }

    public string GetName(int ordinal) {
      return di.GetName(ordinal);
    }

    /// <summary>
    /// A failed lookup is rethrown with the requested name and every column name, comma-separated
    /// in ordinal order, e.g. "Invalid field name: 'Qty'. The available fields are: Id, Name."; the
    /// original exception is kept as the inner exception. Only IndexOutOfRangeException is caught,
    /// so other errors pass through unchanged.
    /// </summary>
    public int GetOrdinal(string name) {
      try {
        return di.GetOrdinal( name );
      }
      catch( IndexOutOfRangeException exc ) {
        string fields = string.Empty;
        for( int i = 0; i < di.FieldCount; ++i ) {
          if( fields.Length > 0 ) {
            fields += ", ";
          }
          fields += di.GetName( i );
        }
        // Construct a more detailed exception...
        var e = new IndexOutOfRangeException( string.Format( "Invalid field name: '{0}'. The available fields are: {1}.", name, fields ), exc );
        throw e;
      }
    }

    public string GetDataTypeName(int ordinal) {
      return di.GetDataTypeName(ordinal);
    }

    public Type GetFieldType(int ordinal) {
      return di.GetFieldType(ordinal);
    }

#endregion

    public void Dispose() { di.Dispose(); }
#endregion

    /// <summary>
    /// Matches names case-insensitively under the invariant culture, so "id" finds column "ID". It
    /// returns false when the reader has no columns and does not throw for a missing name.
    /// </summary>
    public bool ColumnExists( string name ) {
      for( int i = 0; i < di.FieldCount; ++i ) {
        if( di.GetName( i ).Equals( name, StringComparison.InvariantCultureIgnoreCase ) ) {
          return true;
        }
      }
      return false;
    }
  }
}
