Imports System.Security.Cryptography.X509Certificates
Imports kCura.Utility.CertificateGenerator.Interfaces
Namespace Utility.CertificateGenerator

    ''' <summary>
    ''' Wraps an X509Store. Every member except Open, Close and Name throws
    ''' InvalidOperationException until Open has been called.
    ''' </summary>
    Public Class X509StoreProxy
        Implements IX509Store

#Region " Members "
        Private _isOpen As Boolean = False
        Private ReadOnly _name As StoreName = Nothing
        Private ReadOnly _originalInstance As X509Store = Nothing
        Private _x509CollProxy As IX509Certificate2Collection = Nothing
#End Region

#Region " Constructor(s) "
        ''' <summary>
        ''' Creating the proxy does not open the store; the store is only opened by Open.
        ''' </summary>
        Public Sub New(ByVal storeName As StoreName, ByVal storeLoc As StoreLocation)
            _name = storeName
            _originalInstance = New X509Store(storeName, storeLoc)
            _isOpen = False
        End Sub
#End Region


        ''' <summary>
        ''' Adds the given certificate to the backing store
        ''' </summary>
        ''' <param name="cert"></param>
        ''' <remarks>No guarantee is made that this won't duplicate another certificate already in the backing store</remarks>
        Public Sub Add(ByVal cert As Interfaces.IX509Certificate2) Implements IX509Store.Add
            If Not _isOpen Then
                Throw New InvalidOperationException("Must call Open() before performing any operations on this store")
            End If
            ' The store must have been opened with write access, or the underlying X509Store.Add
            ' throws.
            Me._originalInstance.Add(cert.OriginalX509Certificate2)

            'Rebuild the _x509CollProxy because the store's Certificates collection is a copy taken when it is read
            _x509CollProxy = New X509Certificate2CollectionProxy(_originalInstance.Certificates)
        End Sub

        ''' <summary>
        ''' Closes the X509Store object and the backing collection of certificates in the store
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Close() Implements IX509Store.Close

            ' Calling Close on a closed store does nothing. The collection proxy is dropped, so a
            ' later Open builds a new one.
            If _isOpen Then
                _originalInstance.Close()
                _x509CollProxy = Nothing
                _isOpen = False
            End If
        End Sub

        ''' <summary>
        ''' Opens the backing store (if any) so that certificates and the store can be manipulated
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Open(ByVal flags As OpenFlags) Implements IX509Store.Open

            ' A second Open while the store is open is ignored, flags included. Close first to
            ' reopen with different flags.
            If Not _isOpen Then
                _originalInstance.Open(flags)
                ' The collection proxy is built on Open, and again after each Add, from the
                ' store's certificates at that moment.
                _x509CollProxy = New X509Certificate2CollectionProxy(_originalInstance.Certificates)
                _isOpen = True
            End If
        End Sub

        ''' <summary>
        ''' Returns whether the store contains a cert based on thumbprint
        ''' </summary>
        ''' <param name="certHash"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Contains(certHash As Byte()) As Boolean Implements IX509Store.Contains
            If Not _isOpen Then
                ' the delegate's Contains behavior is to throw an undescriptive security exception if it's not open
                Throw New InvalidOperationException("Must call Open() before performing any operations on this store")
            Else
                Return _x509CollProxy.Contains(certHash)
            End If
        End Function

        ''' <summary>
        ''' Returns the List of certificates in the store
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetList() As System.Collections.Generic.List(Of Interfaces.IX509Certificate2) Implements IX509Store.GetList
            If Not _isOpen Then
                Throw New InvalidOperationException("Must call Open() before performing any operations on this store")
            Else
                Return _x509CollProxy.GetList()
            End If
        End Function

        ''' <summary>
        ''' Returns the certificates held in the store
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property Certificates() As Interfaces.IX509Certificate2Collection Implements IX509Store.Certificates
            Get
                If Not _isOpen Then

                    Throw New InvalidOperationException("Must call Open() before performing any operations on this store")
                Else
                    Return _x509CollProxy
                End If
            End Get
        End Property

        Public ReadOnly Property Count() As Integer Implements IX509Store.Count
            Get
                If Not _isOpen Then

                    Throw New InvalidOperationException("Must call Open() before performing any operations on this store")
                Else
                    Return _x509CollProxy.Count
                End If
            End Get
        End Property

        ''' <summary>
        ''' The certificate name of the store
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property Name() As StoreName Implements IX509Store.Name
            Get
                Return _name
            End Get
        End Property

    End Class

End Namespace
