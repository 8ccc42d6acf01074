/*
 * Lists one file-system node through the FindFirstFile and FindNextFile calls behind
 * INativeMethods. Every entry found is yielded as a file or directory node whose parent is the
 * starting node. Subdirectories are not descended: they are yielded as non-empty directories for a
 * caller to list. A search that yields nothing returns the starting node itself as an empty
 * directory. If the search handle is invalid, the path is checked directly or the Win32 error
 * becomes an exception.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Threading;

using Relativity.Transfer.Enumeration.Helpers;
using Relativity.Transfer.Enumeration.Native;
using Relativity.Transfer.Enumeration.Interfaces;
using Relativity.DataTransfer.Nodes;

namespace Relativity.Transfer.Enumeration
{
	internal sealed class NativeNodeEnumerator : IEnumerator<INode>
	{
		/// <summary>
		/// The starting node: its path is searched and it is the parent of every node created here.
		/// </summary>
		private INode _parentNode;
		private SafeFindHandle _fileHandle;
		private NativeFindData _findData;

		private readonly INodeFactory _nodeFactory;
		private readonly ITransferLog _logger;
		private readonly CancellationToken _token;
		private readonly INativeMethods _nativeMethods;

		/// <summary>
		/// Set after the starting node itself has been yielded as a fallback; from then on MoveNext
		/// returns false.
		/// </summary>
		private bool _nodeEnumerated;
		/// <summary>
		/// True once the first search result has been yielded or, being a dot entry, skipped.
		/// </summary>
		private bool _selfFound;
		/// <summary>
		/// Stays true until any entry is yielded; if the search runs out while it is still true,
		/// the starting node is returned as an empty directory.
		/// </summary>
		private bool _isEmpty = true;
		
		public NativeNodeEnumerator(INode initialNode, INodeFactory nodeFactory, INativeMethods nativeMethods, ITransferLog logger, CancellationToken token)
		{
			_nodeFactory = nodeFactory;
			_nativeMethods = nativeMethods;
			_logger = logger;
			_token = token;
			// Current holds the starting node before the first MoveNext, because the fallback
			// paths rebuild their result from Current.
			Current = initialNode;

			Init(initialNode);
		}

		object System.Collections.IEnumerator.Current => Current;

		public INode Current
		{
			get;
			private set;
		}

		public bool MoveNext()
		{
			bool isFound;
			do
			{
				// Checked on every pass, including each skipped dot entry.
				if (_token.IsCancellationRequested)
				{
					throw new OperationCanceledException($"{nameof(NativeNodeEnumerator)} was requested to abort the enumeration.");
				}

				if (_nodeEnumerated)
				{
					return false;
				}

				if (_fileHandle.IsInvalid)
				{
					return HandleInvalidNode();
				}

				// The first result is already in _findData from FindFirstFile, so it is handled
				// before any FindNextFile. A directory flagged as a symbolic link is not yielded
				// and falls through to the next result.
				if (!_selfFound)
				{
					if (IsDirectory && !IsSymbolicLink)
					{
						SetCurrentAsDirectory(false);
						_isEmpty = false;
						_selfFound = !_selfFound;
						return true;
					}
					if (!IsDirectory)
					{
						SetCurrentAsFile();
						_isEmpty = false;
						_selfFound = !_selfFound;
						return true;
					}
				}

				// Any false result ends the listing, whatever its cause.
				isFound = FindNextFileWithErrorLogging();
			} while (isFound && NativeMethodHelper.IsDotOrTwoDotPath(_findData));

			if (isFound && IsDirectory && !IsSymbolicLink)
			{
				SetCurrentAsDirectory(false);
				_isEmpty = false;
				return true;
			}
			if (isFound && !IsDirectory)
			{
				SetCurrentAsFile();
				_isEmpty = false;
				return true;
			}
			// Example: a directory holding only "." and ".." yields nothing above, FindNextFile
			// runs out, and the starting node comes back once as an empty directory.
			if (_isEmpty)
			{
				_nodeEnumerated = true;
				SetCurrentAsSelfDirectory(true);
				return true;
			}

			return false;
		}

		private bool FindNextFileWithErrorLogging()
		{
			var isSuccess = _nativeMethods.FindNextFile(_fileHandle, _findData);
			if (!isSuccess)
			{
				LogLastWin32ErrorCode();
			}
			return isSuccess;
		}

		private void LogLastWin32ErrorCode()
		{
			// Read straight after the failing call, before anything else can replace the last
			// error; codes 0 and 18 are not logged.
			var lastErrorCode = Marshal.GetLastWin32Error();
			if (IsEnumerationCompletedWithoutError(lastErrorCode))
			{
				return;
			}

			_logger.LogInformation(new Win32Exception(lastErrorCode), "Error when calling FindNextFile {0}", lastErrorCode);
		}

		private static bool IsEnumerationCompletedWithoutError(int lastWin32Error)
		{
			const int ERROR_SUCCESS = 0; // operation was successful
			const int ERROR_NO_MORE_FILES = 18; // no more files are available to enumerate;

			return lastWin32Error == ERROR_SUCCESS || lastWin32Error == ERROR_NO_MORE_FILES;
		}

		private bool HandleInvalidNode()
		{
			// Captured before the existence checks, which may make further native calls.
			var lastWin32Error = Marshal.GetLastWin32Error();
			var pathToNode = Current?.AbsolutePath;

			// For case: juctions
			if (NativeMethodHelper.FileExists(pathToNode))
			{
				// Nothing could be listed but the path is a file, so the starting node is rebuilt
				// as a file and enumeration ends.
				SetCurrentAsSelfFile();
				_nodeEnumerated = true;
				_logger.LogInformation("Enumeration yielded {0}. Returning it as file (even though file handle is invalid).", pathToNode, LogRedaction.OnPositions(new[] { 0 }));
				return true;
			}
			if (NativeMethodHelper.DirectoryExists(pathToNode))
			{
				SetCurrentAsSelfDirectory(true);
				_nodeEnumerated = true;
				_logger.LogInformation("Enumeration yielded {0}. Returning it as directory (even though file handle is invalid).", pathToNode, LogRedaction.OnPositions(new[] { 0 }));
				return true;
			}
			// Neither exists: this always throws, with code 3 mapped to PathDoesNotExistException.
			return AbortEnumeration(lastWin32Error);
		}

		public void Reset()
		{
			_findData = new NativeFindData();
			Current = _parentNode;
			FindFile(_parentNode);
		}

		public void Dispose()
		{
			_fileHandle?.Dispose();
		}

		private void Init(INode initialNode)
		{
			_parentNode = initialNode;
			Reset();
		}

		private void FindFile(INode node)
		{
			// Closes a handle from an earlier search before opening a new one.
			_fileHandle?.Dispose();

			var requestedPath = LongPathHelper.ToNativeFormat(node.AbsolutePath);
			_fileHandle = _nativeMethods.FindFirstFile(requestedPath, _findData);

			// A dot entry as the first result is marked found so MoveNext never yields it.
			if (NativeMethodHelper.IsDotOrTwoDotPath(_findData))
			{
				_selfFound = true;
			}
		}

		private void SetCurrentAsFile()
		{
			// Children are always created under the starting node, whatever their depth on disk.
			Current = _nodeFactory.CreateFile(_findData.cFileName, _parentNode, this.LastModified, this.Size);
		}

		private void SetCurrentAsSelfFile()
		{
			var file = Current as IFile;
			Current = _nodeFactory.CreateFile(file.Name, file.Parent, file.Modified, file.Size);
		}

		private void SetCurrentAsDirectory(bool isEmpty)
		{
			Current = _nodeFactory.CreateDirectory(_findData.cFileName, _parentNode, this.LastModified, isEmpty);
		}

		private void SetCurrentAsSelfDirectory(bool isEmpty)
		{
			var directory = Current as IDirectory;
			Current = _nodeFactory.CreateDirectory(directory, isEmpty);
		}

		private static bool AbortEnumeration(int lastErrorCode)
		{
			if (lastErrorCode == 3) // path does not exist
			{
				throw new PathDoesNotExistException();
			}

			throw new EnumerationException(lastErrorCode);
		}

		private DateTime LastModified => this.SafeGetLastWriteTime();

		private DateTime SafeGetLastWriteTime()
		{
			try
			{
				return NativeMethodHelper.ToDateTime(_findData);
			}
			catch (ArgumentOutOfRangeException e)
			{
				var fileTime = NativeMethodHelper.ToFileTime(_findData);
				_logger.LogWarning(e, "Unsupported file time occurred [ftLastWriteTime_dwHighDateTime={0}, ftLastWriteTime_dwLowDateTime={1}, fileTime={2}].", _findData.ftLastWriteTime_dwHighDateTime, _findData.ftLastWriteTime_dwLowDateTime, fileTime);

				// An unrepresentable write time is logged with its raw parts and replaced by
				// DateTime.MinValue, so the listing goes on.
				return DateTime.MinValue;
			}
		}

		private bool IsDirectory => NativeMethodHelper.IsDirectory(_findData);

		private bool IsSymbolicLink => NativeMethodHelper.IsSymbolicLink(_findData);

		private long Size => NativeMethodHelper.ToSize(_findData);
	}
}
