namespace VimApi_60
{

    public partial class VimService : System.Web.Services.Protocols.SoapHttpClientProtocol {
		
		/// <summary>
		/// This is the backing list for ConfigurePowerPolicyCompleted. It is null while there are
		/// no subscribers. It is changed only through the event accessors, each of which swaps in a
		/// whole new delegate with CompareExchange.
		/// </summary>
		private ConfigurePowerPolicyCompletedEventHandler configurePowerPolicyCompleted;
		
		/// <summary>
		/// This is the backing list for UpdateServicePolicyCompleted. It is null when empty and
		/// replaced as a whole on each change.
		/// </summary>
		private UpdateServicePolicyCompletedEventHandler updateServicePolicyCompleted;

        /// <summary>
        /// This is the backing list for StartServiceCompleted. It is null when empty.
        /// </summary>
        private StartServiceCompletedEventHandler startServiceCompleted;
		
		private StopServiceCompletedEventHandler stopServiceCompleted;
		
		private RestartServiceCompletedEventHandler restartServiceCompleted;
		
		private UninstallServiceCompletedEventHandler uninstallServiceCompleted;
		
		private RefreshServicesCompletedEventHandler refreshServicesCompleted;
		
		private ReconfigureSnmpAgentCompletedEventHandler reconfigureSnmpAgentCompleted;
		
		private SendTestNotificationCompletedEventHandler sendTestNotificationCompleted;
		
		private RetrieveDiskPartitionInfoCompletedEventHandler retrieveDiskPartitionInfoCompleted;
		
		private ComputeDiskPartitionInfoCompletedEventHandler computeDiskPartitionInfoCompleted;
		
		/// <summary>
		/// This is the backing list for the resize variant. It is independent of
		/// computeDiskPartitionInfoCompleted.
		/// </summary>
		private ComputeDiskPartitionInfoForResizeCompletedEventHandler computeDiskPartitionInfoForResizeCompleted;
		
		private UpdateDiskPartitionsCompletedEventHandler updateDiskPartitionsCompleted;
		
		private FormatVmfsCompletedEventHandler formatVmfsCompleted;
		
		private MountVmfsVolumeCompletedEventHandler mountVmfsVolumeCompleted;
		
		private UnmountVmfsVolumeCompletedEventHandler unmountVmfsVolumeCompleted;
		
		/// <summary>
		/// This is the backing list for UnmountVmfsVolumeEx_TaskCompleted, kept apart from
		/// unmountVmfsVolumeCompleted.
		/// </summary>
		private UnmountVmfsVolumeEx_TaskCompletedEventHandler unmountVmfsVolumeEx_TaskCompleted;
		
		/// <summary>
		/// This is the backing list for MountVmfsVolumeEx_TaskCompleted, kept apart from
		/// mountVmfsVolumeCompleted.
		/// </summary>
		private MountVmfsVolumeEx_TaskCompletedEventHandler mountVmfsVolumeEx_TaskCompleted;
		
		private UnmapVmfsVolumeEx_TaskCompletedEventHandler unmapVmfsVolumeEx_TaskCompleted;
		
		private DeleteVmfsVolumeStateCompletedEventHandler deleteVmfsVolumeStateCompleted;
		
		private RescanVmfsCompletedEventHandler rescanVmfsCompleted;
		
		private AttachVmfsExtentCompletedEventHandler attachVmfsExtentCompleted;
		
		private ExpandVmfsExtentCompletedEventHandler expandVmfsExtentCompleted;
		
		private UpgradeVmfsCompletedEventHandler upgradeVmfsCompleted;
		
		private UpgradeVmLayoutCompletedEventHandler upgradeVmLayoutCompleted;
		
		/// <summary>
		/// This is the backing list for QueryUnresolvedVmfsVolumeCompleted. Like every field above
		/// it, it is written only by its accessors' compare-and-swap loop, and writing to it
		/// directly would bypass that loop and could drop concurrent subscriptions.
		/// </summary>
		private QueryUnresolvedVmfsVolumeCompletedEventHandler queryUnresolvedVmfsVolumeCompleted;

		/// <summary>
		/// Raised when the asynchronous power-policy call finishes. Subscribers are kept in
		/// configurePowerPolicyCompleted, and every accessor below follows the same lock-free
		/// add/remove pattern.
		/// </summary>
		public event ConfigurePowerPolicyCompletedEventHandler ConfigurePowerPolicyCompleted {
			add {
				// This is the first snapshot of the field. If it is stale by the time of the
				// exchange, the loop simply runs again.
				ConfigurePowerPolicyCompletedEventHandler current = this.configurePowerPolicyCompleted;
				ConfigurePowerPolicyCompletedEventHandler previous;
				// This is a lock-free retry loop. Each pass snapshots the field, computes the new
				// list from that snapshot, and tries to publish it atomically. For example, if two
				// threads add handlers A and B at once, one publishes [A], the other fails its
				// exchange, rereads [A], and publishes [A, B].
				do {
					previous = current;
					// Delegate.Combine never changes its inputs. It builds a new invocation list
					// with value appended after the current handlers, so a thread raising the
					// event on an older list is unaffected. If the field is null, the result is
					// value itself. If value is null, the current list comes back unchanged.
					ConfigurePowerPolicyCompletedEventHandler updated = (ConfigurePowerPolicyCompletedEventHandler)System.Delegate.Combine(previous, value);
					// CompareExchange writes updated only if the field still holds the snapshot
					// taken at the top of this pass. It always returns what the field held just
					// before the call. If another thread subscribed or unsubscribed in between,
					// the returned value differs from the snapshot, nothing is written, and the
					// loop retries with the newer list. This way no concurrent change is lost.
					current = System.Threading.Interlocked.CompareExchange(ref this.configurePowerPolicyCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			// Unsubscribing a handler that was never added is not an error. The loop runs once,
			// writes back the same list, and exits.
			remove {
				ConfigurePowerPolicyCompletedEventHandler current = this.configurePowerPolicyCompleted;
				ConfigurePowerPolicyCompletedEventHandler previous;
				do {
					previous = current;
					// Delegate.Remove takes out the last occurrence of value in the list. For
					// example, removing A from [A, B, A] leaves [A, B]. If value is absent or
					// null, the list is returned as is. Removing the only handler yields null, so
					// the field goes back to having no subscribers.
					ConfigurePowerPolicyCompletedEventHandler updated = (ConfigurePowerPolicyCompletedEventHandler)System.Delegate.Remove(previous, value);
					// The same atomic publish as in add. A removal that races with an add retries
					// against the newer list, so the other thread's handler survives.
					current = System.Threading.Interlocked.CompareExchange(ref this.configurePowerPolicyCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when the asynchronous service-policy update finishes. Adding the same handler
		/// twice makes it run twice per completion, and each remove takes out only one copy.
		/// </summary>
		public event UpdateServicePolicyCompletedEventHandler UpdateServicePolicyCompleted {
			add {
				UpdateServicePolicyCompletedEventHandler current = this.updateServicePolicyCompleted;
				UpdateServicePolicyCompletedEventHandler previous;
				do {
					// On a retry, the snapshot is taken from the value CompareExchange returned,
					// not by rereading the field. This saves one read per pass.
					previous = current;
					UpdateServicePolicyCompletedEventHandler updated = (UpdateServicePolicyCompletedEventHandler)System.Delegate.Combine(previous, value);
					// This compares by reference, not by delegate equality, so a different list
					// object holding the same handlers still counts as a change and forces a
					// retry.
					current = System.Threading.Interlocked.CompareExchange(ref this.updateServicePolicyCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				UpdateServicePolicyCompletedEventHandler current = this.updateServicePolicyCompleted;
				UpdateServicePolicyCompletedEventHandler previous;
				do {
					previous = current;
					// If value is not in the list, Remove returns the same instance. The exchange
					// then succeeds without any effective change.
					UpdateServicePolicyCompletedEventHandler updated = (UpdateServicePolicyCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.updateServicePolicyCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous start-service call finishes. Handlers run in the order they
		/// were added, because Combine appends.
		/// </summary>
		public event StartServiceCompletedEventHandler StartServiceCompleted {
			add {
				StartServiceCompletedEventHandler current = this.startServiceCompleted;
				StartServiceCompletedEventHandler previous;
				do {
                    previous = current;
					StartServiceCompletedEventHandler updated = (StartServiceCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.startServiceCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			// Removal rebuilds the list instead of editing it in place. Any copy of the old list
			// held elsewhere still calls the removed handler.
			remove {
				StartServiceCompletedEventHandler current = this.startServiceCompleted;
				StartServiceCompletedEventHandler previous;
				do {
					previous = current;
					StartServiceCompletedEventHandler updated = (StartServiceCompletedEventHandler)System.Delegate.Remove(previous, value);
					// After a successful exchange the returned value equals the snapshot by
					// reference, which ends the loop.
					current = System.Threading.Interlocked.CompareExchange(ref this.startServiceCompleted, updated, previous);
				}
				while ((object)current != previous);
			}
		}
				
		/// <summary>
		/// Raised when an asynchronous stop-service call finishes. It is stored separately from the
		/// start and restart events, so a handler on one never fires for another.
		/// </summary>
		public event StopServiceCompletedEventHandler StopServiceCompleted {
			add {
				StopServiceCompletedEventHandler current = this.stopServiceCompleted;
				StopServiceCompletedEventHandler previous;
				do {
					previous = current;
					StopServiceCompletedEventHandler updated = (StopServiceCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.stopServiceCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				StopServiceCompletedEventHandler current = this.stopServiceCompleted;
				StopServiceCompletedEventHandler previous;
				do {
					previous = current;
					StopServiceCompletedEventHandler updated = (StopServiceCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.stopServiceCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous restart-service call finishes.
		/// </summary>
		public event RestartServiceCompletedEventHandler RestartServiceCompleted {
			add {
				RestartServiceCompletedEventHandler current = this.restartServiceCompleted;
				RestartServiceCompletedEventHandler previous;
				do {
					previous = current;
					RestartServiceCompletedEventHandler updated = (RestartServiceCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.restartServiceCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				RestartServiceCompletedEventHandler current = this.restartServiceCompleted;
				RestartServiceCompletedEventHandler previous;
				do {
					previous = current;
					RestartServiceCompletedEventHandler updated = (RestartServiceCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.restartServiceCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous uninstall-service call finishes.
		/// </summary>
		public event UninstallServiceCompletedEventHandler UninstallServiceCompleted {
			add {
				UninstallServiceCompletedEventHandler current = this.uninstallServiceCompleted;
				UninstallServiceCompletedEventHandler previous;
				do {
					previous = current;
					// The cast is needed because Combine returns the base Delegate type. Combining
					// delegates of different types throws at run time, but here both sides are
					// always the same handler type.
					UninstallServiceCompletedEventHandler updated = (UninstallServiceCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.uninstallServiceCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				UninstallServiceCompletedEventHandler current = this.uninstallServiceCompleted;
				UninstallServiceCompletedEventHandler previous;
				do {
					previous = current;
					UninstallServiceCompletedEventHandler updated = (UninstallServiceCompletedEventHandler)System.Delegate.Remove(previous, value);
					// Each subscriber's remove must pass the same delegate it added, since Remove
					// matches by target and method.
					current = System.Threading.Interlocked.CompareExchange(ref this.uninstallServiceCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous refresh of the host services finishes.
		/// </summary>
		public event RefreshServicesCompletedEventHandler RefreshServicesCompleted {
			add {
				RefreshServicesCompletedEventHandler current = this.refreshServicesCompleted;
				RefreshServicesCompletedEventHandler previous;
				do {
					previous = current;
					RefreshServicesCompletedEventHandler updated = (RefreshServicesCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.refreshServicesCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				RefreshServicesCompletedEventHandler current = this.refreshServicesCompleted;
				RefreshServicesCompletedEventHandler previous;
				do {
					previous = current;
					RefreshServicesCompletedEventHandler updated = (RefreshServicesCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.refreshServicesCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous SNMP agent reconfiguration finishes.
		/// </summary>
		public event ReconfigureSnmpAgentCompletedEventHandler ReconfigureSnmpAgentCompleted {
			add {
				ReconfigureSnmpAgentCompletedEventHandler current = this.reconfigureSnmpAgentCompleted;
				ReconfigureSnmpAgentCompletedEventHandler previous;
				do {
					previous = current;
					ReconfigureSnmpAgentCompletedEventHandler updated = (ReconfigureSnmpAgentCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.reconfigureSnmpAgentCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				ReconfigureSnmpAgentCompletedEventHandler current = this.reconfigureSnmpAgentCompleted;
				ReconfigureSnmpAgentCompletedEventHandler previous;
				do {
					previous = current;
					ReconfigureSnmpAgentCompletedEventHandler updated = (ReconfigureSnmpAgentCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.reconfigureSnmpAgentCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous test-notification call finishes.
		/// </summary>
		public event SendTestNotificationCompletedEventHandler SendTestNotificationCompleted {
			add {
				SendTestNotificationCompletedEventHandler current = this.sendTestNotificationCompleted;
				SendTestNotificationCompletedEventHandler previous;
				do {
					previous = current;
					SendTestNotificationCompletedEventHandler updated = (SendTestNotificationCompletedEventHandler)System.Delegate.Combine(previous, value);
					// No lock is taken here, so subscribing from a completion handler on another
					// thread cannot deadlock with this accessor.
					current = System.Threading.Interlocked.CompareExchange(ref this.sendTestNotificationCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				SendTestNotificationCompletedEventHandler current = this.sendTestNotificationCompleted;
				SendTestNotificationCompletedEventHandler previous;
				do {
					previous = current;
					SendTestNotificationCompletedEventHandler updated = (SendTestNotificationCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.sendTestNotificationCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous disk-partition retrieval finishes.
		/// </summary>
		public event RetrieveDiskPartitionInfoCompletedEventHandler RetrieveDiskPartitionInfoCompleted {
			add {
				RetrieveDiskPartitionInfoCompletedEventHandler current = this.retrieveDiskPartitionInfoCompleted;
				RetrieveDiskPartitionInfoCompletedEventHandler previous;
				do {
					previous = current;
					RetrieveDiskPartitionInfoCompletedEventHandler updated = (RetrieveDiskPartitionInfoCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.retrieveDiskPartitionInfoCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				RetrieveDiskPartitionInfoCompletedEventHandler current = this.retrieveDiskPartitionInfoCompleted;
				RetrieveDiskPartitionInfoCompletedEventHandler previous;
				do {
					previous = current;
					RetrieveDiskPartitionInfoCompletedEventHandler updated = (RetrieveDiskPartitionInfoCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.retrieveDiskPartitionInfoCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous disk-partition computation finishes.
		/// </summary>
		public event ComputeDiskPartitionInfoCompletedEventHandler ComputeDiskPartitionInfoCompleted {
			add {
				ComputeDiskPartitionInfoCompletedEventHandler current = this.computeDiskPartitionInfoCompleted;
				ComputeDiskPartitionInfoCompletedEventHandler previous;
				do {
					previous = current;
					ComputeDiskPartitionInfoCompletedEventHandler updated = (ComputeDiskPartitionInfoCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.computeDiskPartitionInfoCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				ComputeDiskPartitionInfoCompletedEventHandler current = this.computeDiskPartitionInfoCompleted;
				ComputeDiskPartitionInfoCompletedEventHandler previous;
				do {
					previous = current;
					ComputeDiskPartitionInfoCompletedEventHandler updated = (ComputeDiskPartitionInfoCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.computeDiskPartitionInfoCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous partition computation for a resize finishes. Its list is
		/// separate from the plain compute event above, so handlers must subscribe to each one they
		/// need.
		/// </summary>
		public event ComputeDiskPartitionInfoForResizeCompletedEventHandler ComputeDiskPartitionInfoForResizeCompleted {
			add {
				ComputeDiskPartitionInfoForResizeCompletedEventHandler current = this.computeDiskPartitionInfoForResizeCompleted;
				ComputeDiskPartitionInfoForResizeCompletedEventHandler previous;
				do {
					previous = current;
					ComputeDiskPartitionInfoForResizeCompletedEventHandler updated = (ComputeDiskPartitionInfoForResizeCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.computeDiskPartitionInfoForResizeCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				ComputeDiskPartitionInfoForResizeCompletedEventHandler current = this.computeDiskPartitionInfoForResizeCompleted;
				ComputeDiskPartitionInfoForResizeCompletedEventHandler previous;
				do {
					previous = current;
					ComputeDiskPartitionInfoForResizeCompletedEventHandler updated = (ComputeDiskPartitionInfoForResizeCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.computeDiskPartitionInfoForResizeCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous disk-partition update finishes.
		/// </summary>
		public event UpdateDiskPartitionsCompletedEventHandler UpdateDiskPartitionsCompleted {
			add {
				UpdateDiskPartitionsCompletedEventHandler current = this.updateDiskPartitionsCompleted;
				UpdateDiskPartitionsCompletedEventHandler previous;
				do {
					previous = current;
					UpdateDiskPartitionsCompletedEventHandler updated = (UpdateDiskPartitionsCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.updateDiskPartitionsCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				UpdateDiskPartitionsCompletedEventHandler current = this.updateDiskPartitionsCompleted;
				UpdateDiskPartitionsCompletedEventHandler previous;
				do {
					previous = current;
					UpdateDiskPartitionsCompletedEventHandler updated = (UpdateDiskPartitionsCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.updateDiskPartitionsCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VMFS format call finishes.
		/// </summary>
		public event FormatVmfsCompletedEventHandler FormatVmfsCompleted {
			add {
				FormatVmfsCompletedEventHandler current = this.formatVmfsCompleted;
				FormatVmfsCompletedEventHandler previous;
				do {
					previous = current;
					FormatVmfsCompletedEventHandler updated = (FormatVmfsCompletedEventHandler)System.Delegate.Combine(previous, value);
					// Under heavy contention the loop may repeat several times, but each pass is
					// short. It ends as soon as no other thread changes the field between the
					// snapshot and the exchange.
					current = System.Threading.Interlocked.CompareExchange(ref this.formatVmfsCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				FormatVmfsCompletedEventHandler current = this.formatVmfsCompleted;
				FormatVmfsCompletedEventHandler previous;
				do {
					previous = current;
					FormatVmfsCompletedEventHandler updated = (FormatVmfsCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.formatVmfsCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VMFS volume mount finishes. This is separate from the
		/// MountVmfsVolumeEx_Task event.
		/// </summary>
		public event MountVmfsVolumeCompletedEventHandler MountVmfsVolumeCompleted {
			add {
				MountVmfsVolumeCompletedEventHandler current = this.mountVmfsVolumeCompleted;
				MountVmfsVolumeCompletedEventHandler previous;
				do {
					previous = current;
					MountVmfsVolumeCompletedEventHandler updated = (MountVmfsVolumeCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.mountVmfsVolumeCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				MountVmfsVolumeCompletedEventHandler current = this.mountVmfsVolumeCompleted;
				MountVmfsVolumeCompletedEventHandler previous;
				do {
					previous = current;
					MountVmfsVolumeCompletedEventHandler updated = (MountVmfsVolumeCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.mountVmfsVolumeCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VMFS volume unmount finishes. This is separate from the
		/// UnmountVmfsVolumeEx_Task event.
		/// </summary>
		public event UnmountVmfsVolumeCompletedEventHandler UnmountVmfsVolumeCompleted {
			add {
				UnmountVmfsVolumeCompletedEventHandler current = this.unmountVmfsVolumeCompleted;
				UnmountVmfsVolumeCompletedEventHandler previous;
				do {
					previous = current;
					UnmountVmfsVolumeCompletedEventHandler updated = (UnmountVmfsVolumeCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.unmountVmfsVolumeCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				UnmountVmfsVolumeCompletedEventHandler current = this.unmountVmfsVolumeCompleted;
				UnmountVmfsVolumeCompletedEventHandler previous;
				do {
					previous = current;
					UnmountVmfsVolumeCompletedEventHandler updated = (UnmountVmfsVolumeCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.unmountVmfsVolumeCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when the asynchronous UnmountVmfsVolumeEx_Task call finishes.
		/// </summary>
		public event UnmountVmfsVolumeEx_TaskCompletedEventHandler UnmountVmfsVolumeEx_TaskCompleted {
			add {
				UnmountVmfsVolumeEx_TaskCompletedEventHandler current = this.unmountVmfsVolumeEx_TaskCompleted;
				UnmountVmfsVolumeEx_TaskCompletedEventHandler previous;
				do {
					previous = current;
					UnmountVmfsVolumeEx_TaskCompletedEventHandler updated = (UnmountVmfsVolumeEx_TaskCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.unmountVmfsVolumeEx_TaskCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				UnmountVmfsVolumeEx_TaskCompletedEventHandler current = this.unmountVmfsVolumeEx_TaskCompleted;
				UnmountVmfsVolumeEx_TaskCompletedEventHandler previous;
				do {
					previous = current;
					UnmountVmfsVolumeEx_TaskCompletedEventHandler updated = (UnmountVmfsVolumeEx_TaskCompletedEventHandler)System.Delegate.Remove(previous, value);
					// Clearing all handlers takes one remove per added copy. There is no bulk
					// reset through this event.
					current = System.Threading.Interlocked.CompareExchange(ref this.unmountVmfsVolumeEx_TaskCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when the asynchronous MountVmfsVolumeEx_Task call finishes.
		/// </summary>
		public event MountVmfsVolumeEx_TaskCompletedEventHandler MountVmfsVolumeEx_TaskCompleted {
			add {
				MountVmfsVolumeEx_TaskCompletedEventHandler current = this.mountVmfsVolumeEx_TaskCompleted;
				MountVmfsVolumeEx_TaskCompletedEventHandler previous;
				do {
					previous = current;
					MountVmfsVolumeEx_TaskCompletedEventHandler updated = (MountVmfsVolumeEx_TaskCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.mountVmfsVolumeEx_TaskCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				MountVmfsVolumeEx_TaskCompletedEventHandler current = this.mountVmfsVolumeEx_TaskCompleted;
				MountVmfsVolumeEx_TaskCompletedEventHandler previous;
				do {
					previous = current;
					MountVmfsVolumeEx_TaskCompletedEventHandler updated = (MountVmfsVolumeEx_TaskCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.mountVmfsVolumeEx_TaskCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when the asynchronous UnmapVmfsVolumeEx_Task call finishes.
		/// </summary>
		public event UnmapVmfsVolumeEx_TaskCompletedEventHandler UnmapVmfsVolumeEx_TaskCompleted {
			add {
				UnmapVmfsVolumeEx_TaskCompletedEventHandler current = this.unmapVmfsVolumeEx_TaskCompleted;
				UnmapVmfsVolumeEx_TaskCompletedEventHandler previous;
				do {
					previous = current;
					UnmapVmfsVolumeEx_TaskCompletedEventHandler updated = (UnmapVmfsVolumeEx_TaskCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.unmapVmfsVolumeEx_TaskCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				UnmapVmfsVolumeEx_TaskCompletedEventHandler current = this.unmapVmfsVolumeEx_TaskCompleted;
				UnmapVmfsVolumeEx_TaskCompletedEventHandler previous;
				do {
					previous = current;
					UnmapVmfsVolumeEx_TaskCompletedEventHandler updated = (UnmapVmfsVolumeEx_TaskCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.unmapVmfsVolumeEx_TaskCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VMFS volume-state deletion finishes.
		/// </summary>
		public event DeleteVmfsVolumeStateCompletedEventHandler DeleteVmfsVolumeStateCompleted {
			add {
				DeleteVmfsVolumeStateCompletedEventHandler current = this.deleteVmfsVolumeStateCompleted;
				DeleteVmfsVolumeStateCompletedEventHandler previous;
				do {
					previous = current;
					DeleteVmfsVolumeStateCompletedEventHandler updated = (DeleteVmfsVolumeStateCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.deleteVmfsVolumeStateCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				DeleteVmfsVolumeStateCompletedEventHandler current = this.deleteVmfsVolumeStateCompleted;
				DeleteVmfsVolumeStateCompletedEventHandler previous;
				do {
					previous = current;
					DeleteVmfsVolumeStateCompletedEventHandler updated = (DeleteVmfsVolumeStateCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.deleteVmfsVolumeStateCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VMFS rescan finishes.
		/// </summary>
		public event RescanVmfsCompletedEventHandler RescanVmfsCompleted {
			add {
				RescanVmfsCompletedEventHandler current = this.rescanVmfsCompleted;
				RescanVmfsCompletedEventHandler previous;
				do {
					previous = current;
					RescanVmfsCompletedEventHandler updated = (RescanVmfsCompletedEventHandler)System.Delegate.Combine(previous, value);
					// A handler added while the event is being raised is not called for that
					// raise, because the raiser invokes the list it already read.
					current = System.Threading.Interlocked.CompareExchange(ref this.rescanVmfsCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				RescanVmfsCompletedEventHandler current = this.rescanVmfsCompleted;
				RescanVmfsCompletedEventHandler previous;
				do {
					previous = current;
					RescanVmfsCompletedEventHandler updated = (RescanVmfsCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.rescanVmfsCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VMFS extent attach finishes.
		/// </summary>
		public event AttachVmfsExtentCompletedEventHandler AttachVmfsExtentCompleted {
			add {
				AttachVmfsExtentCompletedEventHandler current = this.attachVmfsExtentCompleted;
				AttachVmfsExtentCompletedEventHandler previous;
				do {
					previous = current;
					AttachVmfsExtentCompletedEventHandler updated = (AttachVmfsExtentCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.attachVmfsExtentCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				AttachVmfsExtentCompletedEventHandler current = this.attachVmfsExtentCompleted;
				AttachVmfsExtentCompletedEventHandler previous;
				do {
					previous = current;
					AttachVmfsExtentCompletedEventHandler updated = (AttachVmfsExtentCompletedEventHandler)System.Delegate.Remove(previous, value);
					// A handler removed during a raise may still be called once if the raiser read
					// the list before the removal was published.
					current = System.Threading.Interlocked.CompareExchange(ref this.attachVmfsExtentCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VMFS extent expansion finishes.
		/// </summary>
		public event ExpandVmfsExtentCompletedEventHandler ExpandVmfsExtentCompleted {
			add {
				ExpandVmfsExtentCompletedEventHandler current = this.expandVmfsExtentCompleted;
				ExpandVmfsExtentCompletedEventHandler previous;
				do {
					previous = current;
					ExpandVmfsExtentCompletedEventHandler updated = (ExpandVmfsExtentCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.expandVmfsExtentCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				ExpandVmfsExtentCompletedEventHandler current = this.expandVmfsExtentCompleted;
				ExpandVmfsExtentCompletedEventHandler previous;
				do {
					previous = current;
					ExpandVmfsExtentCompletedEventHandler updated = (ExpandVmfsExtentCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.expandVmfsExtentCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VMFS upgrade finishes.
		/// </summary>
		public event UpgradeVmfsCompletedEventHandler UpgradeVmfsCompleted {
			add {
				UpgradeVmfsCompletedEventHandler current = this.upgradeVmfsCompleted;
				UpgradeVmfsCompletedEventHandler previous;
				do {
					previous = current;
					UpgradeVmfsCompletedEventHandler updated = (UpgradeVmfsCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.upgradeVmfsCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				UpgradeVmfsCompletedEventHandler current = this.upgradeVmfsCompleted;
				UpgradeVmfsCompletedEventHandler previous;
				do {
					previous = current;
					UpgradeVmfsCompletedEventHandler updated = (UpgradeVmfsCompletedEventHandler)System.Delegate.Remove(previous, value);
					// The loop exits on reference equality with the snapshot. Two different lists
					// that happen to hold equal handlers are still treated as different.
					current = System.Threading.Interlocked.CompareExchange(ref this.upgradeVmfsCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VM layout upgrade finishes.
		/// </summary>
		public event UpgradeVmLayoutCompletedEventHandler UpgradeVmLayoutCompleted {
			add {
				UpgradeVmLayoutCompletedEventHandler current = this.upgradeVmLayoutCompleted;
				UpgradeVmLayoutCompletedEventHandler previous;
				do {
					previous = current;
					UpgradeVmLayoutCompletedEventHandler updated = (UpgradeVmLayoutCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.upgradeVmLayoutCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				UpgradeVmLayoutCompletedEventHandler current = this.upgradeVmLayoutCompleted;
				UpgradeVmLayoutCompletedEventHandler previous;
				do {
					previous = current;
					UpgradeVmLayoutCompletedEventHandler updated = (UpgradeVmLayoutCompletedEventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.upgradeVmLayoutCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous query for unresolved VMFS volumes finishes.
		/// </summary>
		public event QueryUnresolvedVmfsVolumeCompletedEventHandler QueryUnresolvedVmfsVolumeCompleted {
			add {
				QueryUnresolvedVmfsVolumeCompletedEventHandler current = this.queryUnresolvedVmfsVolumeCompleted;
				QueryUnresolvedVmfsVolumeCompletedEventHandler previous;
				do {
					previous = current;
					QueryUnresolvedVmfsVolumeCompletedEventHandler updated = (QueryUnresolvedVmfsVolumeCompletedEventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange(ref this.queryUnresolvedVmfsVolumeCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
			remove {
				QueryUnresolvedVmfsVolumeCompletedEventHandler current = this.queryUnresolvedVmfsVolumeCompleted;
				QueryUnresolvedVmfsVolumeCompletedEventHandler previous;
				do {
					previous = current;
					QueryUnresolvedVmfsVolumeCompletedEventHandler updated = (QueryUnresolvedVmfsVolumeCompletedEventHandler)System.Delegate.Remove(previous, value);
					// As with the other events, an unsubscribe that finds nothing to remove leaves
					// the field unchanged, apart from writing back the same reference.
					current = System.Threading.Interlocked.CompareExchange(ref this.queryUnresolvedVmfsVolumeCompleted, updated, previous);
				}
				while ((object)current != (object)previous);
			}
		}
	}
}
