' Loads five tables of a Jet (Access) database into in-memory DataTables and hands them to callers
' through properties. The constructor builds the Jet 4.0 connection string from the given file
' path and defines each table's columns, types and primary keys. ReadData must therefore come
' after construction: it fills those prepared schemas rather than inventing new ones. ReadData
' opens one connection, runs a SELECT * per table through a fresh adapter stored in a field, and
' then closes the connection. Four tables can be swapped from outside; the number table can only
' be read.
Option Strict Off
Option Explicit On

''' <summary>
''' DB読込、書込
''' </summary>
Public Class clsDataMngAccess

#Region "変数定義"

	'======================================
	' ワーク領域定義
	'======================================
	'----------------------------------------
	' DB接続文字列
	'----------------------------------------
	Private strDbcon As String

	'----------------------------------------
	' テーブル
	'----------------------------------------
	Private dtTorihikiTable As DataTable                ' 取引一覧テーブル
	''' <summary>
	''' Detail rows are keyed by TORIHIKI_NO and MEISAI_NO together, so one transaction number can
	''' own many detail rows.
	''' </summary>
	Private dtTorihikiMeisaiTable As DataTable          ' 取引明細テーブル
	Private dtKouzaMasterTable As DataTable             ' 口座マスタテーブル
	Private dtHimokuMasterTable As DataTable            ' 費目マスタテーブル
	''' <summary>
	''' Holds one NUMBER_VALUE per NUMBER_KIND, keyed on the kind.
	''' </summary>
	Private dtNumberTable As DataTable                  ' Numberマスタテーブル

	'----------------------------------------
	' テーブルアダプタ
	'----------------------------------------
	Private daTorihiki As New OleDb.OleDbDataAdapter
	''' <summary>
	''' Each adapter field is replaced in ReadData by an adapter bound to that call's connection and
	''' query, so the instances created here last only until the first read.
	''' </summary>
	Private daTorihikiMeisai As New OleDb.OleDbDataAdapter
	Private daBalance As New OleDb.OleDbDataAdapter
	Private daKouza As New OleDb.OleDbDataAdapter
	Private daHimoku As New OleDb.OleDbDataAdapter
	Private daNumber As New OleDb.OleDbDataAdapter

#End Region

#Region "プロパティ定義"

	'----------------------------------------
	' TorihikiTable
	'----------------------------------------
	Public Property TorihikiTable() As DataTable
		Get
			Return Me.dtTorihikiTable
		End Get
		Set(ByVal value As DataTable)
			' The setter swaps the reference, so the next ReadData fills the table set here; a
			' replacement table has none of the constructor's columns or primary key unless the
			' caller defines them.
			Me.dtTorihikiTable = value
		End Set
	End Property

	'----------------------------------------
	' TorihikiMeisaiTable
	'----------------------------------------
	Public Property TorihikiMeisaiTable() As DataTable
		Get
			Return Me.dtTorihikiMeisaiTable
		End Get
		Set(ByVal value As DataTable)
			Me.dtTorihikiMeisaiTable = value
		End Set
	End Property

	'----------------------------------------
	' KouzaMasterTable
	'----------------------------------------
	Public Property KouzaMasterTable() As DataTable
		Get
			Return Me.dtKouzaMasterTable
		End Get
		Set(ByVal value As DataTable)
			Me.dtKouzaMasterTable = value
		End Set
	End Property


	'----------------------------------------
	' HimokuMasterTable
	'----------------------------------------
	Public Property HimokuMasterTable() As DataTable
		Get
			Return Me.dtHimokuMasterTable
		End Get
		Set(ByVal value As DataTable)
			Me.dtHimokuMasterTable = value
		End Set
	End Property

	'----------------------------------------
	' NumberTable
	'----------------------------------------
	Public ReadOnly Property NumberTable() As DataTable
		Get
			' Read-only only for the reference: the returned object is the one ReadData fills, so
			' rows the caller edits are changed inside this class too.
			Return Me.dtNumberTable
		End Get
	End Property


#End Region

#Region "イニシャライズ処理"
	''' <summary>
	''' クラスの初期化を行う
	''' </summary>
	''' <param name="p_strMdbPath">DBのパス</param>
	Public Sub New(ByVal p_strMdbPath As String)

		' These column variables exist only to build the schemas below and to name the primary key
		' columns.
		Dim clmTorihikiNo As DataColumn
		Dim clmShiharaiDate As DataColumn
		Dim clmSeq As DataColumn
		Dim clmDataKind As DataColumn
		Dim clmKouzaCode As DataColumn
		Dim clmTekiyou As DataColumn
		Dim clmDeleteFlag As DataColumn
		Dim clmUpDate As DataColumn

		Dim clmMeisaiTorihikiNo As DataColumn
		Dim clmMeisaiMeisaiNo As DataColumn
		Dim clmMeisaiMeisaiSeq As DataColumn
		Dim clmMeisaiTorihikiDate As DataColumn
		Dim clmMeisaiHimokuCode As DataColumn
		Dim clmMeisaiTekiyou As DataColumn
		Dim clmMeisaiKingakuInputValue As DataColumn
		Dim clmMeisaiKingaku As DataColumn
		Dim clmMeisaiTransKouzaCode As DataColumn
		Dim clmMeisaiTransHimokuCode As DataColumn
		Dim clmMeisaiTransTorihikiNo As DataColumn
		Dim clmMeisaiTransMeisaiNo As DataColumn
		Dim clmMeisaiDeleteFlag As DataColumn

		Dim clmKouzaKouzaCode As DataColumn
		Dim clmKouzaKouzaName As DataColumn
		Dim clmKouzaStartDate As DataColumn
		Dim clmKouzaStartKingaku As DataColumn
		Dim clmKouzaKouzaMemo As DataColumn
		Dim clmKouzaSortNo As DataColumn

		Dim clmHimokuHimokuCode As DataColumn
		Dim clmHimokuType As DataColumn
		Dim clmHimokuName As DataColumn
		Dim clmHimokuUseOnlyKouza As DataColumn
		Dim clmHimokuHimokuMemo As DataColumn
		Dim clmHimokuHimokuSortNo As DataColumn

		Dim clmNumberKind As DataColumn
		Dim clmNumberValue As DataColumn

		'
		' DB接続文字列の編集
		'
		strDbcon = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & p_strMdbPath & ";"


		'===================================
		' 取引一覧テーブルの編集
		'===================================
		dtTorihikiTable = New DataTable

		'----------------------------------
		' カラム名
		'----------------------------------
		clmTorihikiNo = New DataColumn("TORIHIKI_NO")
		' Typed columns make Fill convert database values to DateTime or Int32; columns created
		' without a type hold String.
		clmShiharaiDate = New DataColumn("SHIHARAI_DATE", Type.GetType("System.DateTime"))
		clmSeq = New DataColumn("SEQ", Type.GetType("System.Int32"))
		clmDataKind = New DataColumn("DATA_KIND")
		clmKouzaCode = New DataColumn("KOUZA_CODE")
		clmTekiyou = New DataColumn("TEKIYOU")
		clmDeleteFlag = New DataColumn("DELETE_FLAG", Type.GetType("System.String"))
		clmUpDate = New DataColumn("UP_DATE", Type.GetType("System.DateTime"))

		' Fill maps database columns to these columns by name, not by position; a database column
		' not declared here is added to the table by Fill's default schema handling.
		dtTorihikiTable.Columns.Add(clmTorihikiNo)
		dtTorihikiTable.Columns.Add(clmShiharaiDate)
		dtTorihikiTable.Columns.Add(clmSeq)
		dtTorihikiTable.Columns.Add(clmDataKind)
		dtTorihikiTable.Columns.Add(clmKouzaCode)
		dtTorihikiTable.Columns.Add(clmTekiyou)
		dtTorihikiTable.Columns.Add(clmDeleteFlag)
		dtTorihikiTable.Columns.Add(clmUpDate)

		'----------------------------------
		' 主キー定義
		'----------------------------------
		Dim pk0(0) As DataColumn
		' TORIHIKI_NO is the single key, so adding a second row with the same number raises an
		' error, and Fill uses the key to overwrite a matching row instead of adding one.
		pk0(0) = clmTorihikiNo

		dtTorihikiTable.PrimaryKey = pk0

		'----------------------------------
		' ソートプロパティ
		'----------------------------------
		dtTorihikiTable.DefaultView.Sort = "TORIHIKI_NO"

		'==========================================
		' 取引明細テーブルの編集
		'==========================================
		dtTorihikiMeisaiTable = New DataTable

		'----------------------------------
		' カラム名
		'----------------------------------
		clmMeisaiTorihikiNo = New DataColumn("TORIHIKI_NO")
		' Because MEISAI_NO is Int32 while TORIHIKI_NO is a string, the default view orders
		' transaction numbers as text and detail numbers as numbers, e.g. "10" before "9", but
		' detail 2 before detail 10.
		clmMeisaiMeisaiNo = New DataColumn("MEISAI_NO", Type.GetType("System.Int32"))
		clmMeisaiMeisaiSeq = New DataColumn("SEQ", Type.GetType("System.Int32"))
		clmMeisaiTorihikiDate = New DataColumn("TORIHIKI_DATE", Type.GetType("System.DateTime"))
		clmMeisaiHimokuCode = New DataColumn("HIMOKU_CODE")
		clmMeisaiTekiyou = New DataColumn("TEKIYOU")
		clmMeisaiKingakuInputValue = New DataColumn("KINGAKU_INPUT_VALUE")
		' The amount is kept twice: KINGAKU as Decimal and KINGAKU_INPUT_VALUE as an untyped
		' string column.
		clmMeisaiKingaku = New DataColumn("KINGAKU", Type.GetType("System.Decimal"))
		clmMeisaiTransKouzaCode = New DataColumn("TRANS_KOUZA_CODE")
		clmMeisaiTransHimokuCode = New DataColumn("TRANS_HIMOKU_CODE")
		clmMeisaiTransTorihikiNo = New DataColumn("TRANS_TORIHIKI_NO")
		clmMeisaiTransMeisaiNo = New DataColumn("TRANS_MEISAI_NO")
		clmMeisaiDeleteFlag = New DataColumn("DELETE_FLAG")

		dtTorihikiMeisaiTable.Columns.Add(clmMeisaiTorihikiNo)
		dtTorihikiMeisaiTable.Columns.Add(clmMeisaiMeisaiNo)
		dtTorihikiMeisaiTable.Columns.Add(clmMeisaiMeisaiSeq)
		dtTorihikiMeisaiTable.Columns.Add(clmMeisaiTorihikiDate)
		dtTorihikiMeisaiTable.Columns.Add(clmMeisaiHimokuCode)
		dtTorihikiMeisaiTable.Columns.Add(clmMeisaiTekiyou)
		dtTorihikiMeisaiTable.Columns.Add(clmMeisaiKingakuInputValue)
		dtTorihikiMeisaiTable.Columns.Add(clmMeisaiKingaku)
		dtTorihikiMeisaiTable.Columns.Add(clmMeisaiTransKouzaCode)
		dtTorihikiMeisaiTable.Columns.Add(clmMeisaiTransHimokuCode)
		dtTorihikiMeisaiTable.Columns.Add(clmMeisaiTransTorihikiNo)
		dtTorihikiMeisaiTable.Columns.Add(clmMeisaiTransMeisaiNo)
		dtTorihikiMeisaiTable.Columns.Add(clmMeisaiDeleteFlag)
		'----------------------------------
		' 主キー定義
		'----------------------------------
		Dim pk1(1) As DataColumn
		' With the composite key, rows ("A", 1) and ("A", 2) can coexist, but a second ("A", 1) is
		' rejected.
		pk1(0) = clmMeisaiTorihikiNo
		pk1(1) = clmMeisaiMeisaiNo

		dtTorihikiMeisaiTable.PrimaryKey = pk1

		'----------------------------------
		' ソートプロパティ
		'----------------------------------
		dtTorihikiMeisaiTable.DefaultView.Sort = "TORIHIKI_NO , MEISAI_NO"

		'==========================================
		' 口座マスタテーブルの編集
		'==========================================
		dtKouzaMasterTable = New DataTable("MST_KOUZA")

		'----------------------------------
		' カラム名
		'----------------------------------
		clmKouzaKouzaCode = New DataColumn("KOUZA_CODE")
		' START_DATE and START_KINGAKU are untyped, so they are held as strings, unlike the
		' DateTime and Decimal columns of the transaction tables.
		clmKouzaKouzaName = New DataColumn("KOUZA_NAME")
		clmKouzaStartDate = New DataColumn("START_DATE")
		clmKouzaStartKingaku = New DataColumn("START_KINGAKU")
		clmKouzaKouzaMemo = New DataColumn("KOUZA_MEMO")
		clmKouzaSortNo = New DataColumn("SORT_NO", Type.GetType("System.Int32"))

		dtKouzaMasterTable.Columns.Add(clmKouzaKouzaCode)
		dtKouzaMasterTable.Columns.Add(clmKouzaKouzaName)
		dtKouzaMasterTable.Columns.Add(clmKouzaStartDate)
		dtKouzaMasterTable.Columns.Add(clmKouzaStartKingaku)
		dtKouzaMasterTable.Columns.Add(clmKouzaKouzaMemo)
		dtKouzaMasterTable.Columns.Add(clmKouzaSortNo)

		'----------------------------------
		' 主キー定義
		'----------------------------------
		Dim pk3(0) As DataColumn
		pk3(0) = clmKouzaKouzaCode

		' No default sort is set for the master tables, so their DefaultView follows the order in
		' which Fill added the rows.
		dtKouzaMasterTable.PrimaryKey = pk3

		'==========================================
		' 費目マスタテーブルの編集
		'==========================================
		dtHimokuMasterTable = New DataTable("MST_HIMOKU")

		'----------------------------------
		' カラム名
		'----------------------------------
		clmHimokuHimokuCode = New DataColumn("HIMOKU_CODE")
		clmHimokuType = New DataColumn("TYPE")
		clmHimokuName = New DataColumn("HIMOKU_NAME")
		clmHimokuUseOnlyKouza = New DataColumn("USE_ONLY_KOUZA_CODE")
		clmHimokuHimokuMemo = New DataColumn("HIMOKU_MEMO")
		clmHimokuHimokuSortNo = New DataColumn("SORT_NO", Type.GetType("System.Int32"))

		dtHimokuMasterTable.Columns.Add(clmHimokuHimokuCode)
		dtHimokuMasterTable.Columns.Add(clmHimokuType)
		dtHimokuMasterTable.Columns.Add(clmHimokuName)
		dtHimokuMasterTable.Columns.Add(clmHimokuUseOnlyKouza)
		dtHimokuMasterTable.Columns.Add(clmHimokuHimokuMemo)
		dtHimokuMasterTable.Columns.Add(clmHimokuHimokuSortNo)

		'----------------------------------
		' 主キー定義
		'----------------------------------
		Dim pk4(0) As DataColumn
		pk4(0) = clmHimokuHimokuCode

		dtHimokuMasterTable.PrimaryKey = pk4


		'==========================================
		' Numberテーブルの編集
		'==========================================
		dtNumberTable = New DataTable("SYS_NUMBER")

		'----------------------------------
		' カラム名
		'----------------------------------
		clmNumberKind = New DataColumn("NUMBER_KIND")
		' NUMBER_VALUE is Int32, so Fill converts the stored value to an integer and fails on a
		' value it cannot convert.
		clmNumberValue = New DataColumn("NUMBER_VALUE", Type.GetType("System.Int32"))

		dtNumberTable.Columns.Add(clmNumberKind)
		dtNumberTable.Columns.Add(clmNumberValue)

		'----------------------------------
		' 主キー定義
		'----------------------------------
		Dim pk5(0) As DataColumn
		' Keyed by kind, so the table can hold only one row for each NUMBER_KIND.
		pk5(0) = clmNumberKind

		dtNumberTable.PrimaryKey = pk5


	End Sub
#End Region

#Region "メソッド定義"
	''' <summary>
	''' MDB内のデータをテーブルすべてのデータを読み込む
	''' </summary>
	''' <remarks>DBの全データを読み込む</remarks>
	Public Sub ReadData()
		' A new connection is made on each call and is not kept open between reads.
		Dim oleDbcon As New OleDb.OleDbConnection()
		oleDbcon.ConnectionString = Me.strDbcon
		' Open sits before the Try, so if opening fails the exception propagates with nothing to
		' close.
		oleDbcon.Open()
		' The connection is closed in Finally, so a failed read does not keep the file open.
		Try
			' 取引一覧を読み込む
			daTorihiki = New OleDb.OleDbDataAdapter("SELECT * FROM TORIHIKI", oleDbcon)
			' Because every table has a primary key, calling ReadData again refreshes rows whose
			' keys already exist instead of duplicating them; rows deleted from the database stay
			' in memory until the caller removes them.
			daTorihiki.Fill(dtTorihikiTable)

			' 取引明細を読み込む
			daTorihikiMeisai = New OleDb.OleDbDataAdapter("SELECT * FROM TORIHIKI_MEISAI", oleDbcon)
			' The tables are filled one after another: if one query fails, the tables before it
			' are already filled and those after it keep their old contents.
			daTorihikiMeisai.Fill(dtTorihikiMeisaiTable)

			' 口座マスタデータを読み込む
			daKouza = New OleDb.OleDbDataAdapter("SELECT * FROM MST_KOUZA", oleDbcon)
			daKouza.Fill(dtKouzaMasterTable)

			' 費目マスタデータを読み込む
			daHimoku = New OleDb.OleDbDataAdapter("SELECT * FROM MST_HIMOKU", oleDbcon)
			daHimoku.Fill(dtHimokuMasterTable)

			' Numberテーブルを読み込む
			daNumber = New OleDb.OleDbDataAdapter("SELECT * FROM SYS_NUMBER", oleDbcon)
			' The number table is filled last, so it is the table left unchanged by a failure in
			' any earlier query.
			daNumber.Fill(dtNumberTable)
		Finally
			' Fill leaves a connection open if it was open on entry, so this explicit Close is the
			' step that releases the database file.
			oleDbcon.Close()
		End Try
	End Sub

#End Region

End Class
