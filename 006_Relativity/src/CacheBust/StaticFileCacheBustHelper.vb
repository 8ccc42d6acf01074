Imports Relativity
Imports System.Web
Imports System.Web.Hosting

Namespace Global.CacheBust

	''' <summary>
	''' Provides cache buster path url to static files.
	''' </summary>
	Public Class StaticFileCacheBustHelper
		''' <summary>
		''' The path goes inside single quotes, so it must not contain a single quote itself.
		''' </summary>
		Private Const _JS_REF_TEMPLATE As String = "<script type='text/javascript' src='{0}'></script>"
		Private Const _CSS_REF_TEMPLATE As String = "<link href='{0}' rel='stylesheet'/>"

		''' <summary>
		''' Get Javascript href HTML.
		''' </summary>
		''' <param name="rootRelativePath">Relative Path</param>
		''' <param name="folderPath">Root Folder Location</param>
		''' <returns></returns>
		Public Shared Function GetJavascriptHref(rootRelativePath As String, Optional folderPath As String = "") As String
			Return String.Format(_JS_REF_TEMPLATE, GetPath_WithApplicationPath(rootRelativePath, folderPath))
		End Function

		''' <summary>
		''' Get StyleSheet href HTML.
		''' </summary>
		''' <param name="rootRelativePath">Relative Path</param>
		''' <param name="folderPath">Root Folder Location</param>
		''' <returns></returns>
		Public Shared Function GetCssHref(rootRelativePath As String, Optional folderPath As String = "") As String
			Return String.Format(_CSS_REF_TEMPLATE, GetPath_WithApplicationPath(rootRelativePath, folderPath))
		End Function

		''' <summary>
		''' Get computed path with application.
		''' </summary>
		''' <param name="rootRelativePath">Relative Path</param>
		''' <param name="folderPath">Root Folder Location</param>
		''' <returns></returns>
		Public Shared Function GetPath_WithApplicationPath(rootRelativePath As String, Optional folderPath As String = "") As String
			' With ApplicationVirtualPath "/app", "js/site.js" comes back as
			' "/app/js/cb-<ticks>/site.js".
			Return String.Format("{0}/{1}", System.Web.Hosting.HostingEnvironment.ApplicationVirtualPath.TrimEnd("/"c), GetPath(rootRelativePath, folderPath))
		End Function

		''' <summary>
		''' Get computed path.
		''' </summary>
		''' <param name="rootRelativePath">Relative Path</param>
		''' <param name="folderPath">Root Folder Location</param>
		''' <returns></returns>
		Public Shared Function GetPath(rootRelativePath As String, Optional folderPath As String = "") As String
			Return GetPathHelper(rootRelativePath, folderPath)
		End Function

		''' <summary>
		''' Gets computed path from the Relativity's version with application path.
		''' </summary>
		''' <param name="rootRelativePath">The relative path.</param>
		''' <returns>The computed path from the version with application path.</returns>
		Public Shared Function GetPathFromVersion_WithApplicationPath(rootRelativePath As String) As String
			Return String.Format("{0}/{1}", System.Web.Hosting.HostingEnvironment.ApplicationVirtualPath,
				GetPathFromVersion(rootRelativePath))
		End Function

		''' <summary>
		''' Gets computed path from Relativity's version.
		''' </summary>
		''' <param name="rootRelativePath">The relative path.</param>
		''' <returns>The computed path from the version.</returns>
		Public Shared Function GetPathFromVersion(rootRelativePath As String) As String
			' The entry is keyed by a version prefix and rootRelativePath and kept until the file at absolutePath
			' changes, through the CacheDependency.
			Dim cacheKey As String = "version|" & rootRelativePath
			If HttpRuntime.Cache(cacheKey) Is Nothing Then
				Dim absolutePath As String = HostingEnvironment.MapPath("~/" & rootRelativePath)
				Dim version As String =
					System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString().Replace(".", "")

				Dim lastSlash As Integer = rootRelativePath.LastIndexOf("/")
				Dim newPath As String = ""

				' No folder part: "app.js" becomes "cb-1234/app.js".
				If lastSlash < 0 Then
					newPath = "cb-" & version & "/" & rootRelativePath
				Else
					' Inserted before the last slash: "js/app.js" becomes "js/cb-1234/app.js".
					newPath = rootRelativePath.Insert(lastSlash, "/cb-" & version)
				End If
				HttpRuntime.Cache.Insert(cacheKey, newPath, New System.Web.Caching.CacheDependency(absolutePath))
			End If

			Return CStr(System.Web.HttpRuntime.Cache(cacheKey))
		End Function

		''' <summary>
		''' Stamps the path with the file's last write time, so a changed file gets a new link.
		''' </summary>
		Private Shared Function GetPathHelper(rootRelativePath As String, Optional folderPath As String = "") As String
			Dim cacheKey As String = "file|" & folderPath & "|" & rootRelativePath
			If HttpRuntime.Cache(cacheKey) Is Nothing Then
				' folderPath is used only to find the file on disk; it is left out of the returned
				' path.
				Dim absolutePath As String = HostingEnvironment.MapPath("~/" & folderPath & rootRelativePath)
				' The ticks value goes into the path, so editing the file changes the link.
				Dim lastWrite As System.DateTime = System.IO.File.GetLastWriteTime(absolutePath)

				Dim lastSlash As Integer = rootRelativePath.LastIndexOf("/")
				Dim newPath As String = ""

				If lastSlash < 0 Then
					newPath = "cb-" & lastWrite.Ticks.ToString() & "/" & rootRelativePath
				Else
					newPath = rootRelativePath.Insert(lastSlash, "/cb-" & lastWrite.Ticks.ToString())
				End If
				' The dependency removes the entry when the file changes, so the next call stamps
				' the new time.
				HttpRuntime.Cache.Insert(cacheKey, newPath, New System.Web.Caching.CacheDependency(absolutePath))
			End If

			Return CStr(System.Web.HttpRuntime.Cache(cacheKey))
		End Function
	End Class
End Namespace
