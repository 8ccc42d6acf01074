Imports System.Collections

Namespace Query
    ''' <summary>
    ''' Every Acl getter takes an artifact type ID; the general ones also take a permission type ID,
    ''' while the edit, view and delete getters fix the permission kind.
    ''' </summary>
    Public Interface IPermissionsMatrix

        ''' <summary>
        ''' Gets the query result for the given artifact type and permission type as an arraylist.
        ''' </summary>
        ''' <param name="artifactTypeID">The artifact type for which to get the arraylist</param>
        ''' <param name="permissionTypeID">The permission type for which to get the arraylist</param>
        ''' <returns>An arraylist containing results</returns>
        Function GetAclListArray(ByVal artifactTypeID As Integer, ByVal permissionTypeID As Integer) As ArrayList

        ''' <summary>
        ''' Gets the query result for the given artifact type and permission type as a csv.
        ''' </summary>
        ''' <param name="artifactTypeID">The artifact type for which to get the csv</param>
        ''' <param name="permissionTypeID">The permission type for which to get the csv</param>
        ''' <returns>A string containing the permission results</returns>
        Function GetAclListCsv(ByVal artifactTypeID As Integer, ByVal permissionTypeID As Integer) As String

        ''' <summary>
        ''' Gets the query result for the given artifact type's edit permissions
        ''' Shows if given artifact type is 'Editable' by the current user
        ''' </summary>
        ''' <param name="artifactTypeID">The artifact type for which to get the arraylist</param>
        ''' <returns>An arraylist containing results</returns>
        Function GetEditAclList(ByVal artifactTypeID As Integer) As ArrayList

        ''' <summary>
        ''' Gets the query result for the given artifact type's view permissions
        ''' Shows if given artifact type is 'Viewable' by the current user
        ''' </summary>
        ''' <param name="artifactTypeID">The artifact type for which to get the arraylist</param>
        ''' <returns>An arraylist containing results</returns>
        Function GetViewAclList(ByVal artifactTypeID As Integer) As ArrayList

        ''' <summary>
        ''' Gets the query result for the given artifact type's delete permissions
        ''' Shows if given artifact type is 'Deleted' by the current user
        ''' </summary>
        ''' <param name="artifactTypeID">The artifact type for which to get the arraylist</param>
        ''' <returns>An arraylist containing results</returns>
        Function GetDeleteAclList(ByVal artifactTypeID As Integer) As ArrayList

        ReadOnly Property LoggedInUserID() As Int32

        ''' <summary>
        ''' Determines whether the current database is the master database.
        ''' </summary>
        ''' <value>
        ''' True if database is the master database, false if it is a case database.
        ''' </value>
        ReadOnly Property IsMasterDatabase() As Boolean

    End Interface
End Namespace
