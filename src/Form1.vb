Imports System.Data.SqlClient, System.Globalization

Public Class Form1

    ''' <summary>
    ''' The grid is bound to BindingSource1 before any data exists, so columns appear once GetData
    ''' sets the table.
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
            ' Specify a connection string.
            ' Replace <SQL Server> with the SQL Server for your Northwind sample database.  
            ' Use Integrated Security=True if using SQL Server Express 
            ' or Use Integrated Security=True;User Instance=True for SQL Server Express.
            Dim connectionString As String = "Integrated Security=SSPI;Persist Security Info=False;" & _
                "Initial Catalog=Northwind;User ID=sa;password=;" & _
                "Data Source=dbserver.example\VSDOTNET"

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

            ' Resize the master DataGridView columns to fit the newly loaded data.
            DataGridView1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCellsExceptHeader)

        Catch ex As SqlException
            ' Only SqlException is caught here, so other failures still reach Form1_Load; the grid
            ' stays empty.
            MessageBox.Show("Para rodar este exemplo. Substitua a string de conexão usada para um valor válido para o seu sistema.")
        End Try
    End Sub


End Class
