using System;
using System.ComponentModel.Composition.Hosting;
using System.ComponentModel.Composition.Primitives;

namespace Relativity.Transfer
{
	/// <summary>
	/// Represents a disposable base implementation of a plugin service.
	/// </summary>
	public abstract class PluginServiceBase : IDisposable
	{
		/// <summary>
		/// True only when this instance is expected to own the catalog rather than receive it from
		/// the caller.
		/// </summary>
		private readonly bool disposeCatalog;

		private bool disposed;

		/// <summary>
		/// Initializes a new instance of the <see cref="PluginServiceBase" /> class.
		/// </summary>
		protected PluginServiceBase()
			: this(new NullTransferLog())
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PluginServiceBase" /> class.
		/// </summary>
		/// <param name="log">The log.</param>
		protected PluginServiceBase(ITransferLog log)
		{
			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			disposeCatalog = true;
			Log = log;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PluginServiceBase" /> class.
		/// </summary>
		/// <param name="catalog">The catalog.</param>
		/// <param name="log">The log.</param>
		protected PluginServiceBase(ComposablePartCatalog catalog, ITransferLog log)
		{
			if (catalog == null)
			{
				throw new ArgumentNullException(nameof(catalog));
			}

			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			Log = log;
			ComposablePartCatalog = catalog;

			disposeCatalog = false;
		}

		/// <summary>
		/// Gets the log.
		/// </summary>
		protected ITransferLog Log { get; }

		/// <summary>
		/// Gets or sets the composition container.
		/// </summary>
		protected CompositionContainer CompositionContainer { get; set; }

		/// <summary>
		/// Gets or sets the composable part catalog.
		/// </summary>
		protected ComposablePartCatalog ComposablePartCatalog { get; set; }

		/// <summary>
		/// Releases the unmanaged resources and disposes of the managed resources used by the <see cref="PluginServiceBase"/>.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		protected void CleanupResources()
		{
			if (CompositionContainer != null)
			{
				// Nulled after disposal so a later call does nothing.
				CompositionContainer.Dispose();
				CompositionContainer = null;
			}
		}

		/// <summary>
		/// Releases the unmanaged resources and disposes of the managed resources used by the <see cref="PluginServiceBase"/>.
		/// </summary>
		/// <param name="disposing">A value indicating whether managed resources should be disposed</param>
		private void Dispose(bool disposing)
		{
			if (!disposed)
			{
				if (disposing)
				{
					// DEVNOTE: We must dispose the composable part catalog only if this instance created the catalog for this plugin service.
					if (ComposablePartCatalog != null && disposeCatalog)
					{
						// A caller-supplied catalog is never disposed here, since others may still
						// use it.
						ComposablePartCatalog.Dispose();
					}

					ComposablePartCatalog = null;
					CleanupResources();
				}

				disposed = true;
			}
		}
	}
}
