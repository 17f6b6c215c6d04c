using System;
using RenroTia.adTempus.Client;

namespace RenroTia.adTempus.Importers.WindowsTaskScheduler {
	/// <summary>
	/// Argments for ScheduledTask import event, <see cref="TaskSchedulerImporter.ScheduleImported"/>.
	/// </summary>
	public sealed class ImportEventArgs : EventArgs {
		/// <summary>
		/// Task schedule imported by the event.
		/// </summary>
		public ScheduledTask Task { get; internal set; }

		/// <summary>
		/// Job corresponding to the imported schedule.
		/// </summary>
		public Job Job { get; internal set; }

		/// <summary>
		/// Only the importer's assembly can construct this; it sets Task and Job through the
		/// internal setters before raising the event.
		/// </summary>
		internal ImportEventArgs() {
		}
	}
}
