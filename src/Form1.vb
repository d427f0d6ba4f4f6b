Imports System.Data.SqlClient, System.Globalization

Public Class Form1

    ''' <summary>
    ''' The grid is bound to BindingSource1 before any data exists; GetData binds it again once it
    ''' sets the table, so that the columns appear.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles MyBase.Load

        ' Automatically generate columns and rows.
        DataGridView1.DataSource = BindingSource1
        ' Create and populate the DataSet.
        GetData("select * from Customers")
    End Sub


    Private Sub GetData(ByVal selectCommand As String)

        Try
            ' The connection string is the ConnectionString setting (app.config).
            ' Point its Data Source at the SQL Server for your Northwind sample database.  
            ' Use Integrated Security=True if using SQL Server Express 
            ' or Use Integrated Security=True;User Instance=True for SQL Server Express.
            Dim connectionString As String = My.Settings.ConnectionString

            ' Create a new data adapter based on the specified query.
            Dim dataAdapter As New SqlDataAdapter(selectCommand, connectionString)

            'Create a command builder to generate SQL update, insert, and delete commands based on selectCommand. These are used to update Data Source.
            Dim commandBuilder As New SqlCommandBuilder(dataAdapter)

            ' Populate a new data table and bind it to the BindingSource.
            Dim table As New DataTable
            ' Invariant culture keeps the table's sorting, filtering and string comparisons the
            ' same on every user's regional settings.
            table.Locale = CultureInfo.InvariantCulture
            ' Fill opens and closes the connection itself.
            dataAdapter.Fill(table)
            BindingSource1.DataSource = table
            ' Bind the grid again so that it makes the new table's columns (Mono makes none otherwise).
            DataGridView1.DataSource = Nothing
            DataGridView1.DataSource = BindingSource1

            ' Resize the master DataGridView columns to fit the newly loaded data.
            DataGridView1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCellsExceptHeader)

        Catch ex As SqlException
            ' Only SqlException is caught here, so other failures still reach Form1_Load; the grid
            ' stays empty.
            MessageBox.Show("Para rodar este exemplo. Substitua a string de conexão usada para um valor válido para o seu sistema.")
        End Try
    End Sub


End Class
