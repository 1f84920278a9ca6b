' Stand-in for the schema classes of SQL2 in the outside helper library HelpersObnorelPublic:
' the field types and table fields that Queries.CheckDB names, for each database kind.
Namespace HelpersObnorelPublic
Partial Public Class SQL2

    Public Class MySQL
        Public Class CheckDB
            Public Enum FieldType
                gt_GUID
                gt_String
                gt_NormString
                gt_MediumString
                gt_LongString
                gt_Text
                gt_Boolean
                gt_Number
                gt_SmallNumber
                gt_Money
                gt_Date
                gt_DateTime
                gt_Timestamp
                gt_MediumBlob
                mvarChar32
                mvarChar64
                mvarChar
                mText
                mBoolean
                mtinyInt
                mInt32
                mInt64
                mDateTime
                mTimeStamp
                mBlob
                cGUID
                cVarChar
                cText
                cNText
                cBoolean
                cTinyInteger
                cSmallInteger
                cInteger
                cBigInteger
                cFloat
                cCurrency
                cDateClassic
                cRoboTimeStamp
                Guid
                NameOfGuid
                NameOfPerson
                LineOfText
                [Boolean]
                Number
                SortKeyIndex
                Type
                [Integer]
                BigInt
                [Long]
                [Single]
                DateTime
                TimeStamp
                Blob
            End Enum

            Private Shared Function SqlType(type As FieldType) As String
                Select Case type
                    Case FieldType.gt_GUID, FieldType.mvarChar32, FieldType.cGUID, FieldType.Guid
                        Return "VARCHAR(64)"
                    Case FieldType.mvarChar64, FieldType.NameOfGuid
                        Return "VARCHAR(128)"
                    Case FieldType.gt_String, FieldType.gt_NormString, FieldType.mvarChar, FieldType.cVarChar, FieldType.NameOfPerson
                        Return "VARCHAR(255)"
                    Case FieldType.gt_Boolean, FieldType.mBoolean, FieldType.cBoolean, FieldType.Boolean
                        Return "TINYINT(1)"
                    Case FieldType.mtinyInt, FieldType.cTinyInteger
                        Return "TINYINT"
                    Case FieldType.gt_SmallNumber, FieldType.cSmallInteger
                        Return "SMALLINT"
                    Case FieldType.gt_Number, FieldType.mInt32, FieldType.cInteger, FieldType.Number, FieldType.SortKeyIndex, FieldType.Type, FieldType.Integer
                        Return "INT"
                    Case FieldType.mInt64, FieldType.cBigInteger, FieldType.BigInt, FieldType.Long
                        Return "BIGINT"
                    Case FieldType.cFloat, FieldType.Single
                        Return "FLOAT"
                    Case FieldType.gt_Money, FieldType.cCurrency
                        Return "DECIMAL(19,4)"
                    Case FieldType.gt_Date
                        Return "DATE"
                    Case FieldType.gt_DateTime, FieldType.mDateTime, FieldType.cDateClassic, FieldType.DateTime
                        Return "DATETIME"
                    Case FieldType.gt_Timestamp, FieldType.mTimeStamp, FieldType.cRoboTimeStamp, FieldType.TimeStamp
                        Return "TIMESTAMP NOT NULL DEFAULT CURRENT_TIMESTAMP"
                    Case FieldType.gt_MediumBlob, FieldType.mBlob, FieldType.Blob
                        Return "LONGBLOB"
                    Case Else
                        Return "LONGTEXT"
                End Select
            End Function

            Public Class TableField
                Inherits CheckDBField

                ''' <summary>
                ''' after names the column this one follows. A time stamp with autoUpdate also
                ''' changes whenever its row does.
                ''' </summary>
                Public Sub New(name As String, type As FieldType, Optional after As String = "", Optional autoUpdate As Boolean = False, Optional defaultValue As String = "", Optional primaryKey As Boolean = False, Optional autoIncrement As Boolean = False, Optional comment As String = "")
                    MyBase.New(name, SqlType(type), defaultValue, primaryKey)
                    Me.After = after
                    If defaultValue = "" AndAlso ColumnType = "TINYINT(1)" Then Me.DefaultValue = "0"
                    If autoUpdate AndAlso ColumnType.StartsWith("TIMESTAMP") Then ColumnType &= " ON UPDATE CURRENT_TIMESTAMP"
                    If autoIncrement Then ColumnType &= " AUTO_INCREMENT"
                    If comment > "" Then ColumnType &= String.Format(" COMMENT '{0}'", Replace(comment, "'", "''"))
                End Sub
            End Class

            Public Shared Function GetPrimaryKeys(table As String) As ArrayList
                Dim sql As String = "SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE WHERE TABLE_SCHEMA=DATABASE() AND TABLE_NAME=@p0 AND CONSTRAINT_NAME='PRIMARY' ORDER BY ORDINAL_POSITION"
                Return New ArrayList(Query(sql, New Object() {table}).Rows.Cast(Of DataRow).Select(Function(x) x(0).ToString).ToArray)
            End Function

            ''' <summary>
            ''' Makes keyFields the table's primary key, in place of any it had.
            ''' </summary>
            Public Shared Sub AddPrimaryKeys(table As String, keyFields As ArrayList)
                Dim dropKey As String = If(GetPrimaryKeys(table).Count > 0, "DROP PRIMARY KEY, ", "")
                ExecuteCommand(String.Format("ALTER TABLE {0} {1}ADD PRIMARY KEY ({2})", table, dropKey, Common.ArrayToString(keyFields, ",", "`", "`")))
            End Sub
        End Class
    End Class

    Public Class OleDB
        ''' <summary>
        ''' Microsoft Access cannot run here: its tables are made on the SQLite stand-in file.
        ''' </summary>
        Public Class CheckDB
            Public Enum FieldType
                gt_AutoID
                gt_Boolean
                gt_LongString
                gt_Text
                gt_SmallNumber
                gt_Number
                Text
                Bool
                Memo
                Varchar
                DateTime
                [Long]
                Guid
                Int
                [Single]
                [Double]
                Image
                dbText
                dbBoolean
                dbInteger
                dbDecimal
                dbMemo
                dbDate
                dbLongText
                dbSingle
            End Enum

            Private Shared Function SqlType(type As FieldType) As String
                Select Case type
                    Case FieldType.gt_AutoID, FieldType.gt_Boolean, FieldType.gt_SmallNumber, FieldType.gt_Number, FieldType.Bool, FieldType.Long, FieldType.Int, FieldType.dbBoolean, FieldType.dbInteger
                        Return "INTEGER"
                    Case FieldType.Single, FieldType.Double, FieldType.dbDecimal, FieldType.dbSingle
                        Return "REAL"
                    Case FieldType.DateTime, FieldType.dbDate
                        Return "DATETIME"
                    Case FieldType.Image
                        Return "BLOB"
                    Case Else
                        Return "TEXT"
                End Select
            End Function

            Public Class TableField
                Inherits CheckDBField

                Public Sub New(name As String, type As FieldType, Optional defaultValue As String = "", Optional primaryKey As Boolean = False)
                    MyBase.New(name, SqlType(type), defaultValue, primaryKey)
                End Sub
            End Class
        End Class
    End Class

    Public Class SQLite
        Public Class CheckDB
            Public Enum FieldType
                dbText
                dbInteger
                dbDate
                dbMemo
                TEXT
                NUMERIC
                [DATE]
                BLOB
                Int
                DateTime
            End Enum

            Private Shared Function SqlType(type As FieldType) As String
                Select Case type
                    Case FieldType.dbInteger, FieldType.Int
                        Return "INTEGER"
                    Case FieldType.dbDate, FieldType.DateTime
                        Return "DATETIME"
                    Case FieldType.dbMemo
                        Return "TEXT"
                    Case Else
                        Return [Enum].GetName(GetType(FieldType), type)
                End Select
            End Function

            Public Class TableField
                Inherits CheckDBField

                Public Sub New(name As String, type As FieldType, defaultValue As String, primaryKey As Boolean, notNull As Boolean)
                    MyBase.New(name, SqlType(type), defaultValue, primaryKey)
                    If notNull Then ColumnType &= " NOT NULL"
                End Sub
            End Class
        End Class
    End Class

End Class
End Namespace
