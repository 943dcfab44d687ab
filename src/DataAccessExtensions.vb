Option Compare Binary
Option Explicit On

Imports System.Data.Common
Imports BOM_WO_Compare.M_LoggingHelper
Imports BOM_WO_Compare.M_Defs
Imports BOM_WO_Compare.M_VBHelper

Module DataAccessExtensions


    <System.Runtime.CompilerServices.Extension()>
    Public Sub Delete(ByRef connection As gsDataAccess, selectQuery As String)

        Dim da As DbDataAdapter
        Dim ds As DataSet

        da = connection.GetDataAdapter(selectQuery)
        ds = connection.GetDataSet(da, Nothing, Nothing)

        ' The delete command must be set before Update, or the adapter has no command for the
        ' rows marked below.
        connection.AutoPopulateAdapterCommands(da, gsDataAccess.CommandType.Delete, ds)

        For Each tbl As DataTable In ds.Tables

            For Each row As DataRow In tbl.Rows
                ' Unchanged rows are only marked Deleted, not removed, so the loop over Rows
                ' stays valid. A query returning no rows leaves nothing to send.
                row.Delete()
            Next

        Next

        da.Update(ds)

        da.Dispose()
        ds.Dispose()

    End Sub

    ''' <summary>
    ''' da is ByRef, so an adapter created here is handed back to the caller, who can reuse it
    ''' in Update.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function GetDataSet(ByRef connection As gsDataAccess, selectQuery As String, Optional ByRef da As DataAdapter = Nothing) As DataSet

        If da Is Nothing Then
            da = connection.GetDataAdapter(selectQuery)
        End If

        GetDataSet = connection.GetDataSet(da, Nothing, Nothing)

    End Function

    ''' <summary>
    ''' Returns the first table in the dataset. Does not check if the table has any rows
    ''' </summary>
    ''' <param name="ds">The dataset to extract from</param>
    ''' <returns>The first table or nothing if no table exists</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function Table(ByRef ds As DataSet) As DataTable

        If ds.Tables.Count > 0 Then
            Return ds.Tables.Item(0)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Updates the first table of the dataset after populating the adapter's commands automatically
    ''' </summary>
    ''' <param name="ds">DataSet to update with.  Tablename should be specified</param>
    ''' <param name="connection">Connection to use</param>
    ''' <param name="da">Adapter being used.  If Nothing, one is taken from the connection</param>
    ''' <returns>True if successful</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function Update(ByRef ds As DataSet, connection As gsDataAccess, da As DbDataAdapter) As Boolean

        If da Is Nothing Then
            da = connection.GetDataAdapter()
        End If

        Try

            connection.AutoPopulateAdapterCommands(da, gsDataAccess.CommandType.All, ds)

            Try
                ' Only the first table is written back.
                da.Update(ds, ds.Tables.Item(0).TableName)
            Catch
                Throw
            End Try
        Catch ex As Exception
            DLException(ex, Nothing, M_LoggingHelper.DebugLevelType.ErrorCritical, "Update", "D:\Projects\BOM_Reschedule\Working Copy\BOM_WO_Compare\BOM_WO_Compare\GSSData\gssDataAccess.vb", 2935)
            Throw ex
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Builds the update and delete commands of the adapter from the columns of the first table.
    ''' </summary>
    ''' <param name="da">Adapter to populate</param>
    ''' <param name="ds">Dataset being used, we expect a first table of its tables</param>
    ''' <param name="PrimaryKeyCols">Collection of primary key columns</param>
    ''' <returns>True if successful, false otherwise</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function SetUpdateDeleteCommand(ByVal da As DbDataAdapter, ByVal ds As DataSet, ByVal PrimaryKeyCols As DataColumn()) As Boolean

        Dim UpdateCMD As String
        Dim DeleteCMD As String
        Dim UpdateColsSet As String
        Dim UpdateWhere As String

        Dim DBParams As Dictionary(Of String, DbType)
        Dim DelParams As Dictionary(Of String, DbType)

        Try

            ' A dataset with no tables makes Table return Nothing, so this line throws and the
            ' catch below logs it and returns False.
            UpdateCMD = "Update " & Table(ds).TableName & " Set {0} Where {1}"
            DeleteCMD = "Delete from " & Table(ds).TableName & " Where {0}"

            UpdateColsSet = ""


            DBParams = New Dictionary(Of String, DbType)
            DelParams = New Dictionary(Of String, DbType)

            'Update params
            For Each col As DataColumn In Table(ds).Columns
                ' For Id as the key and Qty, Desc as the other columns, this loop builds "Qty
                ' = ?,Desc = ?," and the key loop builds "Id = ? and ". The trailing
                ' separators are then passed to TrimEndString.
                If Not PrimaryKeyCols.Contains(col) Then 'Key columns are not updated, they form the where clause
                    UpdateColsSet = UpdateColsSet & col.ColumnName & " = ?,"
                    DBParams.Add(col.ColumnName, GetDBType(col))
                End If
            Next

            UpdateColsSet = TrimEndString(UpdateColsSet, ",")

            UpdateWhere = ""

            For Each col As DataColumn In PrimaryKeyCols
                UpdateWhere = UpdateWhere & col.ColumnName & " = ? and "
                ' Dictionary.Add throws on a repeated name, so a key column listed twice ends
                ' in the catch and a False result.
                DBParams.Add(col.ColumnName, GetDBType(col))
                ' Delete filters on the key columns alone.
                DelParams.Add(col.ColumnName, GetDBType(col))
            Next

            UpdateWhere = TrimEndString(UpdateWhere, " and ")


            UpdateCMD = String.Format(UpdateCMD, UpdateColsSet, UpdateWhere)
            DeleteCMD = String.Format(DeleteCMD, UpdateWhere)

            Dim UpdateCommand As DbCommand = daConC.GetCommand(UpdateCMD)
            ' The ? placeholders are positional, so parameters must follow the order the
            ' columns were appended: set columns in table order, then key columns. The
            ' dictionaries are filled in that order.
            For Each param As KeyValuePair(Of String, DbType) In DBParams
                ' Key columns find the row by the values it was read with.
                gsDataAccess.AddParameterToCommand(UpdateCommand, "@" & param.Key, param.Value, Nothing, Nothing, Nothing, If(DelParams.ContainsKey(param.Key), DataRowVersion.Original, DataRowVersion.Default))
            Next

            Dim DeleteCommand As DbCommand = daConC.GetCommand(DeleteCMD)
            For Each param As KeyValuePair(Of String, DbType) In DelParams
                gsDataAccess.AddParameterToCommand(DeleteCommand, "@" & param.Key, param.Value, Nothing, Nothing, Nothing, DataRowVersion.Default)
            Next

            da.UpdateCommand = UpdateCommand
            da.DeleteCommand = DeleteCommand

            Return True

        Catch ex As Exception
            DLException(ex, Nothing, M_LoggingHelper.DebugLevelType.ErrorCritical, "SetUpdateDeleteCommand", "D:\Projects\BOM_Reschedule\Working Copy\BOM_WO_Compare\BOM_WO_Compare\GSSData\gssDataAccess.vb", 3010)
            Return False
        End Try

    End Function

    Private Function GetDBType(col As DataColumn) As DbType

        Dim dbType As DbType

        Select Case col.DataType
            Case GetType(String), GetType(Char)
                dbType = DbType.String
            Case GetType(Int16), GetType(Short)
                dbType = DbType.Int16
            Case GetType(Int32), GetType(Integer)
                dbType = DbType.Int32
            Case GetType(Int64), GetType(Long), GetType(IntPtr)
                dbType = DbType.Int64
            Case GetType(UInt16), GetType(UShort)
                dbType = DbType.UInt16
            Case GetType(UInt32), GetType(UInteger)
                dbType = DbType.UInt32
            Case GetType(UInt64), GetType(ULong), GetType(UIntPtr)
                dbType = DbType.UInt64
            Case GetType(Boolean)
                dbType = DbType.Boolean
            Case GetType(Byte)
                dbType = DbType.Byte
            Case GetType(Date)
                ' Date and DateTime are one type, so this case takes both and keeps the time of day.
                dbType = DbType.DateTime
            Case GetType(DateTime)
                dbType = DbType.DateTime
            Case GetType(Double)
                dbType = DbType.Double
            Case GetType(Single)
                dbType = DbType.Single
        End Select

        ' Types not listed leave dbType at its default value, DbType.AnsiString.
        Return dbType

    End Function

End Module
