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
				ConfigurePowerPolicyCompletedEventHandler ConfigurePowerPolicyCompleted2 = this.configurePowerPolicyCompleted;
				ConfigurePowerPolicyCompletedEventHandler ConfigurePowerPolicyCompleted3;
				// This is a lock-free retry loop. Each pass snapshots the field, computes the new
				// list from that snapshot, and tries to publish it atomically. For example, if two
				// threads add handlers A and B at once, one publishes [A], the other fails its
				// exchange, rereads [A], and publishes [A, B].
				do {
					ConfigurePowerPolicyCompleted3 =ConfigurePowerPolicyCompleted2;
					// Delegate.Combine never changes its inputs. It builds a new invocation list
					// with value appended after the current handlers, so a thread raising the
					// event on an older list is unaffected. If the field is null, the result is
					// value itself. If value is null, the current list comes back unchanged.
					ConfigurePowerPolicyCompletedEventHandler value2 = (ConfigurePowerPolicyCompletedEventHandler)System.Delegate.Combine(ConfigurePowerPolicyCompleted3, value);
					// CompareExchange writes value2 only if the field still holds the snapshot
					// taken at the top of this pass. It always returns what the field held just
					// before the call. If another thread subscribed or unsubscribed in between,
					// the returned value differs from the snapshot, nothing is written, and the
					// loop retries with the newer list. This way no concurrent change is lost.
					ConfigurePowerPolicyCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.configurePowerPolicyCompleted, value2, ConfigurePowerPolicyCompleted3);
				}
				while ((object)ConfigurePowerPolicyCompleted2 != (object)ConfigurePowerPolicyCompleted3);
			}
			// Unsubscribing a handler that was never added is not an error. The loop runs once,
			// writes back the same list, and exits.
			remove {
				ConfigurePowerPolicyCompletedEventHandler ConfigurePowerPolicyCompleted2 = this.configurePowerPolicyCompleted;
				ConfigurePowerPolicyCompletedEventHandler ConfigurePowerPolicyCompleted3;
				do {
					ConfigurePowerPolicyCompleted3 =ConfigurePowerPolicyCompleted2;
					// Delegate.Remove takes out the last occurrence of value in the list. For
					// example, removing A from [A, B, A] leaves [A, B]. If value is absent or
					// null, the list is returned as is. Removing the only handler yields null, so
					// the field goes back to having no subscribers.
					ConfigurePowerPolicyCompletedEventHandler value2 = (ConfigurePowerPolicyCompletedEventHandler)System.Delegate.Remove(ConfigurePowerPolicyCompleted3, value);
					// The same atomic publish as in add. A removal that races with an add retries
					// against the newer list, so the other thread's handler survives.
					ConfigurePowerPolicyCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.configurePowerPolicyCompleted, value2, ConfigurePowerPolicyCompleted3);
				}
				while ((object)ConfigurePowerPolicyCompleted2 != (object)ConfigurePowerPolicyCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when the asynchronous service-policy update finishes. Adding the same handler
		/// twice makes it run twice per completion, and each remove takes out only one copy.
		/// </summary>
		public event UpdateServicePolicyCompletedEventHandler UpdateServicePolicyCompleted {
			add {
				UpdateServicePolicyCompletedEventHandler UpdateServicePolicyCompleted2 = this.updateServicePolicyCompleted;
				UpdateServicePolicyCompletedEventHandler UpdateServicePolicyCompleted3;
				do {
					// On a retry, the snapshot is taken from the value CompareExchange returned,
					// not by rereading the field. This saves one read per pass.
					UpdateServicePolicyCompleted3 =UpdateServicePolicyCompleted2;
					UpdateServicePolicyCompletedEventHandler value2 = (UpdateServicePolicyCompletedEventHandler)System.Delegate.Combine(UpdateServicePolicyCompleted3, value);
					// This compares by reference, not by delegate equality, so a different list
					// object holding the same handlers still counts as a change and forces a
					// retry.
					UpdateServicePolicyCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.updateServicePolicyCompleted, value2, UpdateServicePolicyCompleted3);
				}
				while ((object)UpdateServicePolicyCompleted2 != (object)UpdateServicePolicyCompleted3);
			}
			remove {
				UpdateServicePolicyCompletedEventHandler UpdateServicePolicyCompleted2 = this.updateServicePolicyCompleted;
				UpdateServicePolicyCompletedEventHandler UpdateServicePolicyCompleted3;
				do {
					UpdateServicePolicyCompleted3 =UpdateServicePolicyCompleted2;
					// If value is not in the list, Remove returns the same instance. The exchange
					// then succeeds without any effective change.
					UpdateServicePolicyCompletedEventHandler value2 = (UpdateServicePolicyCompletedEventHandler)System.Delegate.Remove(UpdateServicePolicyCompleted3, value);
					UpdateServicePolicyCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.updateServicePolicyCompleted, value2, UpdateServicePolicyCompleted3);
				}
				while ((object)UpdateServicePolicyCompleted2 != (object)UpdateServicePolicyCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous start-service call finishes. Handlers run in the order they
		/// were added, because Combine appends.
		/// </summary>
		public event StartServiceCompletedEventHandler StartServiceCompleted {
			add {
				StartServiceCompletedEventHandler StartServiceCompleted2 = this.startServiceCompleted;
				StartServiceCompletedEventHandler StartServiceCompleted3;
				do {
                    StartServiceCompleted3 = StartServiceCompleted2;
					StartServiceCompletedEventHandler value2 = (StartServiceCompletedEventHandler)System.Delegate.Combine(StartServiceCompleted3, value);
					StartServiceCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.startServiceCompleted, value2, StartServiceCompleted3);
				}
				while ((object)StartServiceCompleted2 != (object)StartServiceCompleted3);
			}
			// Removal rebuilds the list instead of editing it in place. Any copy of the old list
			// held elsewhere still calls the removed handler.
			remove {
				StartServiceCompletedEventHandler StartServiceCompleted2 = this.startServiceCompleted;
				StartServiceCompletedEventHandler StartServiceCompleted3;
				do {
					StartServiceCompleted3 = StartServiceCompleted2;
					StartServiceCompletedEventHandler value2 = (StartServiceCompletedEventHandler)System.Delegate.Remove(StartServiceCompleted3, value);
					// After a successful exchange the returned value equals the snapshot by
					// reference, which ends the loop.
					StartServiceCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.startServiceCompleted, value2, StartServiceCompleted3);
				}
				while ((object)StartServiceCompleted2 !=StartServiceCompleted3);
			}
		}
				
		/// <summary>
		/// Raised when an asynchronous stop-service call finishes. It is stored separately from the
		/// start and restart events, so a handler on one never fires for another.
		/// </summary>
		public event StopServiceCompletedEventHandler StopServiceCompleted {
			add {
				StopServiceCompletedEventHandler StopServiceCompleted2 = this.stopServiceCompleted;
				StopServiceCompletedEventHandler StopServiceCompleted3;
				do {
					StopServiceCompleted3 = StopServiceCompleted2;
					StopServiceCompletedEventHandler value2 = (StopServiceCompletedEventHandler)System.Delegate.Combine(StopServiceCompleted3, value);
					StopServiceCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.stopServiceCompleted, value2, StopServiceCompleted3);
				}
				while ((object)StopServiceCompleted2 != (object)StopServiceCompleted3);
			}
			remove {
				StopServiceCompletedEventHandler StopServiceCompleted2 = this.stopServiceCompleted;
				StopServiceCompletedEventHandler StopServiceCompleted3;
				do {
					StopServiceCompleted3 = StopServiceCompleted2;
					StopServiceCompletedEventHandler value2 = (StopServiceCompletedEventHandler)System.Delegate.Remove(StopServiceCompleted3, value);
					StopServiceCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.stopServiceCompleted, value2, StopServiceCompleted3);
				}
				while ((object)StopServiceCompleted2 != (object)StopServiceCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous restart-service call finishes.
		/// </summary>
		public event RestartServiceCompletedEventHandler RestartServiceCompleted {
			add {
				RestartServiceCompletedEventHandler RestartServiceCompleted2 = this.restartServiceCompleted;
				RestartServiceCompletedEventHandler RestartServiceCompleted3;
				do {
					RestartServiceCompleted3 = RestartServiceCompleted2;
					RestartServiceCompletedEventHandler value2 = (RestartServiceCompletedEventHandler)System.Delegate.Combine(RestartServiceCompleted3, value);
					RestartServiceCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.restartServiceCompleted, value2, RestartServiceCompleted3);
				}
				while ((object)RestartServiceCompleted2 != (object)RestartServiceCompleted3);
			}
			remove {
				RestartServiceCompletedEventHandler RestartServiceCompleted2 = this.restartServiceCompleted;
				RestartServiceCompletedEventHandler RestartServiceCompleted3;
				do {
					RestartServiceCompleted3 =RestartServiceCompleted2;
					RestartServiceCompletedEventHandler value2 = (RestartServiceCompletedEventHandler)System.Delegate.Remove(RestartServiceCompleted3, value);
					RestartServiceCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.restartServiceCompleted, value2, RestartServiceCompleted3);
				}
				while ((object)RestartServiceCompleted2 != (object)RestartServiceCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous uninstall-service call finishes.
		/// </summary>
		public event UninstallServiceCompletedEventHandler UninstallServiceCompleted {
			add {
				UninstallServiceCompletedEventHandler UninstallServiceCompleted2 = this.uninstallServiceCompleted;
				UninstallServiceCompletedEventHandler UninstallServiceCompleted3;
				do {
					UninstallServiceCompleted3 = UninstallServiceCompleted2;
					// The cast is needed because Combine returns the base Delegate type. Combining
					// delegates of different types throws at run time, but here both sides are
					// always the same handler type.
					UninstallServiceCompletedEventHandler value2 = (UninstallServiceCompletedEventHandler)System.Delegate.Combine(UninstallServiceCompleted3, value);
					UninstallServiceCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.uninstallServiceCompleted, value2, UninstallServiceCompleted3);
				}
				while ((object)UninstallServiceCompleted2 != (object)UninstallServiceCompleted3);
			}
			remove {
				UninstallServiceCompletedEventHandler UninstallServiceCompleted2 = this.uninstallServiceCompleted;
				UninstallServiceCompletedEventHandler UninstallServiceCompleted3;
				do {
					UninstallServiceCompleted3 = UninstallServiceCompleted2;
					UninstallServiceCompletedEventHandler value2 = (UninstallServiceCompletedEventHandler)System.Delegate.Remove(UninstallServiceCompleted3, value);
					// Each subscriber's remove must pass the same delegate it added, since Remove
					// matches by target and method.
					UninstallServiceCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.uninstallServiceCompleted, value2, UninstallServiceCompleted3);
				}
				while ((object)UninstallServiceCompleted2 != (object)UninstallServiceCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous refresh of the host services finishes.
		/// </summary>
		public event RefreshServicesCompletedEventHandler RefreshServicesCompleted {
			add {
				RefreshServicesCompletedEventHandler RefreshServicesCompleted2 = this.refreshServicesCompleted;
				RefreshServicesCompletedEventHandler RefreshServicesCompleted3;
				do {
					RefreshServicesCompleted3 = RefreshServicesCompleted2;
					RefreshServicesCompletedEventHandler value2 = (RefreshServicesCompletedEventHandler)System.Delegate.Combine(RefreshServicesCompleted3, value);
					RefreshServicesCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.refreshServicesCompleted, value2, RefreshServicesCompleted3);
				}
				while ((object)RefreshServicesCompleted2 != (object)RefreshServicesCompleted3);
			}
			remove {
				RefreshServicesCompletedEventHandler RefreshServicesCompleted2 = this.refreshServicesCompleted;
				RefreshServicesCompletedEventHandler RefreshServicesCompleted3;
				do {
					RefreshServicesCompleted3 = RefreshServicesCompleted2;
					RefreshServicesCompletedEventHandler value2 = (RefreshServicesCompletedEventHandler)System.Delegate.Remove(RefreshServicesCompleted3, value);
					RefreshServicesCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.refreshServicesCompleted, value2, RefreshServicesCompleted3);
				}
				while ((object)RefreshServicesCompleted2 != (object)RefreshServicesCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous SNMP agent reconfiguration finishes.
		/// </summary>
		public event ReconfigureSnmpAgentCompletedEventHandler ReconfigureSnmpAgentCompleted {
			add {
				ReconfigureSnmpAgentCompletedEventHandler ReconfigureSnmpAgentCompleted2 = this.reconfigureSnmpAgentCompleted;
				ReconfigureSnmpAgentCompletedEventHandler ReconfigureSnmpAgentCompleted3;
				do {
					ReconfigureSnmpAgentCompleted3 = ReconfigureSnmpAgentCompleted2;
					ReconfigureSnmpAgentCompletedEventHandler value2 = (ReconfigureSnmpAgentCompletedEventHandler)System.Delegate.Combine(ReconfigureSnmpAgentCompleted3, value);
					ReconfigureSnmpAgentCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.reconfigureSnmpAgentCompleted, value2, ReconfigureSnmpAgentCompleted3);
				}
				while ((object)ReconfigureSnmpAgentCompleted2 != (object)ReconfigureSnmpAgentCompleted3);
			}
			remove {
				ReconfigureSnmpAgentCompletedEventHandler ReconfigureSnmpAgentCompleted2 = this.reconfigureSnmpAgentCompleted;
				ReconfigureSnmpAgentCompletedEventHandler ReconfigureSnmpAgentCompleted3;
				do {
					ReconfigureSnmpAgentCompleted3 = ReconfigureSnmpAgentCompleted2;
					ReconfigureSnmpAgentCompletedEventHandler value2 = (ReconfigureSnmpAgentCompletedEventHandler)System.Delegate.Remove(ReconfigureSnmpAgentCompleted3, value);
					ReconfigureSnmpAgentCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.reconfigureSnmpAgentCompleted, value2, ReconfigureSnmpAgentCompleted3);
				}
				while ((object)ReconfigureSnmpAgentCompleted2 != (object)ReconfigureSnmpAgentCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous test-notification call finishes.
		/// </summary>
		public event SendTestNotificationCompletedEventHandler SendTestNotificationCompleted {
			add {
				SendTestNotificationCompletedEventHandler SendTestNotificationCompleted2 = this.sendTestNotificationCompleted;
				SendTestNotificationCompletedEventHandler SendTestNotificationCompleted3;
				do {
					SendTestNotificationCompleted3 =SendTestNotificationCompleted2;
					SendTestNotificationCompletedEventHandler value2 = (SendTestNotificationCompletedEventHandler)System.Delegate.Combine(SendTestNotificationCompleted3, value);
					// No lock is taken here, so subscribing from a completion handler on another
					// thread cannot deadlock with this accessor.
					SendTestNotificationCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.sendTestNotificationCompleted, value2, SendTestNotificationCompleted3);
				}
				while ((object)SendTestNotificationCompleted2 != (object)SendTestNotificationCompleted3);
			}
			remove {
				SendTestNotificationCompletedEventHandler SendTestNotificationCompleted2 = this.sendTestNotificationCompleted;
				SendTestNotificationCompletedEventHandler SendTestNotificationCompleted3;
				do {
					SendTestNotificationCompleted3 =SendTestNotificationCompleted2;
					SendTestNotificationCompletedEventHandler value2 = (SendTestNotificationCompletedEventHandler)System.Delegate.Remove(SendTestNotificationCompleted3, value);
					SendTestNotificationCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.sendTestNotificationCompleted, value2, SendTestNotificationCompleted3);
				}
				while ((object)SendTestNotificationCompleted2 != (object)SendTestNotificationCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous disk-partition retrieval finishes.
		/// </summary>
		public event RetrieveDiskPartitionInfoCompletedEventHandler RetrieveDiskPartitionInfoCompleted {
			add {
				RetrieveDiskPartitionInfoCompletedEventHandler RetrieveDiskPartitionInfoCompleted2 = this.retrieveDiskPartitionInfoCompleted;
				RetrieveDiskPartitionInfoCompletedEventHandler RetrieveDiskPartitionInfoCompleted3;
				do {
					RetrieveDiskPartitionInfoCompleted3 = RetrieveDiskPartitionInfoCompleted2;
					RetrieveDiskPartitionInfoCompletedEventHandler value2 = (RetrieveDiskPartitionInfoCompletedEventHandler)System.Delegate.Combine(RetrieveDiskPartitionInfoCompleted3, value);
					RetrieveDiskPartitionInfoCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.retrieveDiskPartitionInfoCompleted, value2, RetrieveDiskPartitionInfoCompleted3);
				}
				while ((object)RetrieveDiskPartitionInfoCompleted2 != (object)RetrieveDiskPartitionInfoCompleted3);
			}
			remove {
				RetrieveDiskPartitionInfoCompletedEventHandler RetrieveDiskPartitionInfoCompleted2 = this.retrieveDiskPartitionInfoCompleted;
				RetrieveDiskPartitionInfoCompletedEventHandler RetrieveDiskPartitionInfoCompleted3;
				do {
					RetrieveDiskPartitionInfoCompleted3 = RetrieveDiskPartitionInfoCompleted2;
					RetrieveDiskPartitionInfoCompletedEventHandler value2 = (RetrieveDiskPartitionInfoCompletedEventHandler)System.Delegate.Remove(RetrieveDiskPartitionInfoCompleted3, value);
					RetrieveDiskPartitionInfoCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.retrieveDiskPartitionInfoCompleted, value2, RetrieveDiskPartitionInfoCompleted3);
				}
				while ((object)RetrieveDiskPartitionInfoCompleted2 != (object)RetrieveDiskPartitionInfoCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous disk-partition computation finishes.
		/// </summary>
		public event ComputeDiskPartitionInfoCompletedEventHandler ComputeDiskPartitionInfoCompleted {
			add {
				ComputeDiskPartitionInfoCompletedEventHandler ComputeDiskPartitionInfoCompleted2 = this.computeDiskPartitionInfoCompleted;
				ComputeDiskPartitionInfoCompletedEventHandler ComputeDiskPartitionInfoCompleted3;
				do {
					ComputeDiskPartitionInfoCompleted3 = ComputeDiskPartitionInfoCompleted2;
					ComputeDiskPartitionInfoCompletedEventHandler value2 = (ComputeDiskPartitionInfoCompletedEventHandler)System.Delegate.Combine(ComputeDiskPartitionInfoCompleted3, value);
					ComputeDiskPartitionInfoCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.computeDiskPartitionInfoCompleted, value2, ComputeDiskPartitionInfoCompleted3);
				}
				while ((object)ComputeDiskPartitionInfoCompleted2 != (object)ComputeDiskPartitionInfoCompleted3);
			}
			remove {
				ComputeDiskPartitionInfoCompletedEventHandler ComputeDiskPartitionInfoCompleted2 = this.computeDiskPartitionInfoCompleted;
				ComputeDiskPartitionInfoCompletedEventHandler ComputeDiskPartitionInfoCompleted3;
				do {
					ComputeDiskPartitionInfoCompleted3 = ComputeDiskPartitionInfoCompleted2;
					ComputeDiskPartitionInfoCompletedEventHandler value2 = (ComputeDiskPartitionInfoCompletedEventHandler)System.Delegate.Remove(ComputeDiskPartitionInfoCompleted3, value);
					ComputeDiskPartitionInfoCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.computeDiskPartitionInfoCompleted, value2, ComputeDiskPartitionInfoCompleted3);
				}
				while ((object)ComputeDiskPartitionInfoCompleted2 != (object)ComputeDiskPartitionInfoCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous partition computation for a resize finishes. Its list is
		/// separate from the plain compute event above, so handlers must subscribe to each one they
		/// need.
		/// </summary>
		public event ComputeDiskPartitionInfoForResizeCompletedEventHandler ComputeDiskPartitionInfoForResizeCompleted {
			add {
				ComputeDiskPartitionInfoForResizeCompletedEventHandler ComputeDiskPartitionInfoForResizeCompleted2 = this.computeDiskPartitionInfoForResizeCompleted;
				ComputeDiskPartitionInfoForResizeCompletedEventHandler ComputeDiskPartitionInfoForResizeCompleted3;
				do {
					ComputeDiskPartitionInfoForResizeCompleted3 = ComputeDiskPartitionInfoForResizeCompleted2;
					ComputeDiskPartitionInfoForResizeCompletedEventHandler value2 = (ComputeDiskPartitionInfoForResizeCompletedEventHandler)System.Delegate.Combine(ComputeDiskPartitionInfoForResizeCompleted3, value);
					ComputeDiskPartitionInfoForResizeCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.computeDiskPartitionInfoForResizeCompleted, value2, ComputeDiskPartitionInfoForResizeCompleted3);
				}
				while ((object)ComputeDiskPartitionInfoForResizeCompleted2 != (object)ComputeDiskPartitionInfoForResizeCompleted3);
			}
			remove {
				ComputeDiskPartitionInfoForResizeCompletedEventHandler ComputeDiskPartitionInfoForResizeCompleted2 = this.computeDiskPartitionInfoForResizeCompleted;
				ComputeDiskPartitionInfoForResizeCompletedEventHandler ComputeDiskPartitionInfoForResizeCompleted3;
				do {
					ComputeDiskPartitionInfoForResizeCompleted3 = ComputeDiskPartitionInfoForResizeCompleted2;
					ComputeDiskPartitionInfoForResizeCompletedEventHandler value2 = (ComputeDiskPartitionInfoForResizeCompletedEventHandler)System.Delegate.Remove(ComputeDiskPartitionInfoForResizeCompleted3, value);
					ComputeDiskPartitionInfoForResizeCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.computeDiskPartitionInfoForResizeCompleted, value2, ComputeDiskPartitionInfoForResizeCompleted3);
				}
				while ((object)ComputeDiskPartitionInfoForResizeCompleted2 != (object)ComputeDiskPartitionInfoForResizeCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous disk-partition update finishes.
		/// </summary>
		public event UpdateDiskPartitionsCompletedEventHandler UpdateDiskPartitionsCompleted {
			add {
				UpdateDiskPartitionsCompletedEventHandler UpdateDiskPartitionsCompleted2 = this.updateDiskPartitionsCompleted;
				UpdateDiskPartitionsCompletedEventHandler UpdateDiskPartitionsCompleted3;
				do {
					UpdateDiskPartitionsCompleted3 = UpdateDiskPartitionsCompleted2;
					UpdateDiskPartitionsCompletedEventHandler value2 = (UpdateDiskPartitionsCompletedEventHandler)System.Delegate.Combine(UpdateDiskPartitionsCompleted3, value);
					UpdateDiskPartitionsCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.updateDiskPartitionsCompleted, value2, UpdateDiskPartitionsCompleted3);
				}
				while ((object)UpdateDiskPartitionsCompleted2 != (object)UpdateDiskPartitionsCompleted3);
			}
			remove {
				UpdateDiskPartitionsCompletedEventHandler UpdateDiskPartitionsCompleted2 = this.updateDiskPartitionsCompleted;
				UpdateDiskPartitionsCompletedEventHandler UpdateDiskPartitionsCompleted3;
				do {
					UpdateDiskPartitionsCompleted3 = UpdateDiskPartitionsCompleted2;
					UpdateDiskPartitionsCompletedEventHandler value2 = (UpdateDiskPartitionsCompletedEventHandler)System.Delegate.Remove(UpdateDiskPartitionsCompleted3, value);
					UpdateDiskPartitionsCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.updateDiskPartitionsCompleted, value2, UpdateDiskPartitionsCompleted3);
				}
				while ((object)UpdateDiskPartitionsCompleted2 != (object)UpdateDiskPartitionsCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VMFS format call finishes.
		/// </summary>
		public event FormatVmfsCompletedEventHandler FormatVmfsCompleted {
			add {
				FormatVmfsCompletedEventHandler FormatVmfsCompleted2 = this.formatVmfsCompleted;
				FormatVmfsCompletedEventHandler FormatVmfsCompleted3;
				do {
					FormatVmfsCompleted3 = FormatVmfsCompleted2;
					FormatVmfsCompletedEventHandler value2 = (FormatVmfsCompletedEventHandler)System.Delegate.Combine(FormatVmfsCompleted3, value);
					// Under heavy contention the loop may repeat several times, but each pass is
					// short. It ends as soon as no other thread changes the field between the
					// snapshot and the exchange.
					FormatVmfsCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.formatVmfsCompleted, value2, FormatVmfsCompleted3);
				}
				while ((object)FormatVmfsCompleted2 != (object)FormatVmfsCompleted3);
			}
			remove {
				FormatVmfsCompletedEventHandler FormatVmfsCompleted2 = this.formatVmfsCompleted;
				FormatVmfsCompletedEventHandler FormatVmfsCompleted3;
				do {
					FormatVmfsCompleted3 = FormatVmfsCompleted2;
					FormatVmfsCompletedEventHandler value2 = (FormatVmfsCompletedEventHandler)System.Delegate.Remove(FormatVmfsCompleted3, value);
					FormatVmfsCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.formatVmfsCompleted, value2, FormatVmfsCompleted3);
				}
				while ((object)FormatVmfsCompleted2 != (object)FormatVmfsCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VMFS volume mount finishes. This is separate from the
		/// MountVmfsVolumeEx_Task event.
		/// </summary>
		public event MountVmfsVolumeCompletedEventHandler MountVmfsVolumeCompleted {
			add {
				MountVmfsVolumeCompletedEventHandler MountVmfsVolumeCompleted2 = this.mountVmfsVolumeCompleted;
				MountVmfsVolumeCompletedEventHandler MountVmfsVolumeCompleted3;
				do {
					MountVmfsVolumeCompleted3 = MountVmfsVolumeCompleted2;
					MountVmfsVolumeCompletedEventHandler value2 = (MountVmfsVolumeCompletedEventHandler)System.Delegate.Combine(MountVmfsVolumeCompleted3, value);
					MountVmfsVolumeCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.mountVmfsVolumeCompleted, value2, MountVmfsVolumeCompleted3);
				}
				while ((object)MountVmfsVolumeCompleted2 != (object)MountVmfsVolumeCompleted3);
			}
			remove {
				MountVmfsVolumeCompletedEventHandler MountVmfsVolumeCompleted2 = this.mountVmfsVolumeCompleted;
				MountVmfsVolumeCompletedEventHandler MountVmfsVolumeCompleted3;
				do {
					MountVmfsVolumeCompleted3 = MountVmfsVolumeCompleted2;
					MountVmfsVolumeCompletedEventHandler value2 = (MountVmfsVolumeCompletedEventHandler)System.Delegate.Remove(MountVmfsVolumeCompleted3, value);
					MountVmfsVolumeCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.mountVmfsVolumeCompleted, value2, MountVmfsVolumeCompleted3);
				}
				while ((object)MountVmfsVolumeCompleted2 != (object)MountVmfsVolumeCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VMFS volume unmount finishes. This is separate from the
		/// UnmountVmfsVolumeEx_Task event.
		/// </summary>
		public event UnmountVmfsVolumeCompletedEventHandler UnmountVmfsVolumeCompleted {
			add {
				UnmountVmfsVolumeCompletedEventHandler UnmountVmfsVolumeCompleted2 = this.unmountVmfsVolumeCompleted;
				UnmountVmfsVolumeCompletedEventHandler UnmountVmfsVolumeCompleted3;
				do {
					UnmountVmfsVolumeCompleted3 = UnmountVmfsVolumeCompleted2;
					UnmountVmfsVolumeCompletedEventHandler value2 = (UnmountVmfsVolumeCompletedEventHandler)System.Delegate.Combine(UnmountVmfsVolumeCompleted3, value);
					UnmountVmfsVolumeCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.unmountVmfsVolumeCompleted, value2, UnmountVmfsVolumeCompleted3);
				}
				while ((object)UnmountVmfsVolumeCompleted2 != (object)UnmountVmfsVolumeCompleted3);
			}
			remove {
				UnmountVmfsVolumeCompletedEventHandler UnmountVmfsVolumeCompleted2 = this.unmountVmfsVolumeCompleted;
				UnmountVmfsVolumeCompletedEventHandler UnmountVmfsVolumeCompleted3;
				do {
					UnmountVmfsVolumeCompleted3 =UnmountVmfsVolumeCompleted2;
					UnmountVmfsVolumeCompletedEventHandler value2 = (UnmountVmfsVolumeCompletedEventHandler)System.Delegate.Remove(UnmountVmfsVolumeCompleted3, value);
					UnmountVmfsVolumeCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.unmountVmfsVolumeCompleted, value2, UnmountVmfsVolumeCompleted3);
				}
				while ((object)UnmountVmfsVolumeCompleted2 != (object)UnmountVmfsVolumeCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when the asynchronous UnmountVmfsVolumeEx_Task call finishes.
		/// </summary>
		public event UnmountVmfsVolumeEx_TaskCompletedEventHandler UnmountVmfsVolumeEx_TaskCompleted {
			add {
				UnmountVmfsVolumeEx_TaskCompletedEventHandler UnmountVmfsVolumeEx_TaskCompleted2 = this.unmountVmfsVolumeEx_TaskCompleted;
				UnmountVmfsVolumeEx_TaskCompletedEventHandler UnmountVmfsVolumeEx_TaskCompleted3;
				do {
					UnmountVmfsVolumeEx_TaskCompleted3 = UnmountVmfsVolumeEx_TaskCompleted2;
					UnmountVmfsVolumeEx_TaskCompletedEventHandler value2 = (UnmountVmfsVolumeEx_TaskCompletedEventHandler)System.Delegate.Combine(UnmountVmfsVolumeEx_TaskCompleted3, value);
					UnmountVmfsVolumeEx_TaskCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.unmountVmfsVolumeEx_TaskCompleted, value2, UnmountVmfsVolumeEx_TaskCompleted3);
				}
				while ((object)UnmountVmfsVolumeEx_TaskCompleted2 != (object)UnmountVmfsVolumeEx_TaskCompleted3);
			}
			remove {
				UnmountVmfsVolumeEx_TaskCompletedEventHandler UnmountVmfsVolumeEx_TaskCompleted2 = this.unmountVmfsVolumeEx_TaskCompleted;
				UnmountVmfsVolumeEx_TaskCompletedEventHandler UnmountVmfsVolumeEx_TaskCompleted3;
				do {
					UnmountVmfsVolumeEx_TaskCompleted3 = UnmountVmfsVolumeEx_TaskCompleted2;
					UnmountVmfsVolumeEx_TaskCompletedEventHandler value2 = (UnmountVmfsVolumeEx_TaskCompletedEventHandler)System.Delegate.Remove(UnmountVmfsVolumeEx_TaskCompleted3, value);
					// Clearing all handlers takes one remove per added copy. There is no bulk
					// reset through this event.
					UnmountVmfsVolumeEx_TaskCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.unmountVmfsVolumeEx_TaskCompleted, value2, UnmountVmfsVolumeEx_TaskCompleted3);
				}
				while ((object)UnmountVmfsVolumeEx_TaskCompleted2 != (object)UnmountVmfsVolumeEx_TaskCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when the asynchronous MountVmfsVolumeEx_Task call finishes.
		/// </summary>
		public event MountVmfsVolumeEx_TaskCompletedEventHandler MountVmfsVolumeEx_TaskCompleted {
			add {
				MountVmfsVolumeEx_TaskCompletedEventHandler MountVmfsVolumeEx_TaskCompleted2 = this.mountVmfsVolumeEx_TaskCompleted;
				MountVmfsVolumeEx_TaskCompletedEventHandler MountVmfsVolumeEx_TaskCompleted3;
				do {
					MountVmfsVolumeEx_TaskCompleted3 =MountVmfsVolumeEx_TaskCompleted2;
					MountVmfsVolumeEx_TaskCompletedEventHandler value2 = (MountVmfsVolumeEx_TaskCompletedEventHandler)System.Delegate.Combine(MountVmfsVolumeEx_TaskCompleted3, value);
					MountVmfsVolumeEx_TaskCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.mountVmfsVolumeEx_TaskCompleted, value2, MountVmfsVolumeEx_TaskCompleted3);
				}
				while ((object)MountVmfsVolumeEx_TaskCompleted2 != (object)MountVmfsVolumeEx_TaskCompleted3);
			}
			remove {
				MountVmfsVolumeEx_TaskCompletedEventHandler MountVmfsVolumeEx_TaskCompleted2 = this.mountVmfsVolumeEx_TaskCompleted;
				MountVmfsVolumeEx_TaskCompletedEventHandler MountVmfsVolumeEx_TaskCompleted3;
				do {
					MountVmfsVolumeEx_TaskCompleted3 = MountVmfsVolumeEx_TaskCompleted2;
					MountVmfsVolumeEx_TaskCompletedEventHandler value2 = (MountVmfsVolumeEx_TaskCompletedEventHandler)System.Delegate.Remove(MountVmfsVolumeEx_TaskCompleted3, value);
					MountVmfsVolumeEx_TaskCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.mountVmfsVolumeEx_TaskCompleted, value2, MountVmfsVolumeEx_TaskCompleted3);
				}
				while ((object)MountVmfsVolumeEx_TaskCompleted2 != (object)MountVmfsVolumeEx_TaskCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when the asynchronous UnmapVmfsVolumeEx_Task call finishes.
		/// </summary>
		public event UnmapVmfsVolumeEx_TaskCompletedEventHandler UnmapVmfsVolumeEx_TaskCompleted {
			add {
				UnmapVmfsVolumeEx_TaskCompletedEventHandler UnmapVmfsVolumeEx_TaskCompleted2 = this.unmapVmfsVolumeEx_TaskCompleted;
				UnmapVmfsVolumeEx_TaskCompletedEventHandler UnmapVmfsVolumeEx_TaskCompleted3;
				do {
					UnmapVmfsVolumeEx_TaskCompleted3 = UnmapVmfsVolumeEx_TaskCompleted2;
					UnmapVmfsVolumeEx_TaskCompletedEventHandler value2 = (UnmapVmfsVolumeEx_TaskCompletedEventHandler)System.Delegate.Combine(UnmapVmfsVolumeEx_TaskCompleted3, value);
					UnmapVmfsVolumeEx_TaskCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.unmapVmfsVolumeEx_TaskCompleted, value2, UnmapVmfsVolumeEx_TaskCompleted3);
				}
				while ((object)UnmapVmfsVolumeEx_TaskCompleted2 != (object)UnmapVmfsVolumeEx_TaskCompleted3);
			}
			remove {
				UnmapVmfsVolumeEx_TaskCompletedEventHandler UnmapVmfsVolumeEx_TaskCompleted2 = this.unmapVmfsVolumeEx_TaskCompleted;
				UnmapVmfsVolumeEx_TaskCompletedEventHandler UnmapVmfsVolumeEx_TaskCompleted3;
				do {
					UnmapVmfsVolumeEx_TaskCompleted3 = UnmapVmfsVolumeEx_TaskCompleted2;
					UnmapVmfsVolumeEx_TaskCompletedEventHandler value2 = (UnmapVmfsVolumeEx_TaskCompletedEventHandler)System.Delegate.Remove(UnmapVmfsVolumeEx_TaskCompleted3, value);
					UnmapVmfsVolumeEx_TaskCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.unmapVmfsVolumeEx_TaskCompleted, value2, UnmapVmfsVolumeEx_TaskCompleted3);
				}
				while ((object)UnmapVmfsVolumeEx_TaskCompleted2 != (object)UnmapVmfsVolumeEx_TaskCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VMFS volume-state deletion finishes.
		/// </summary>
		public event DeleteVmfsVolumeStateCompletedEventHandler DeleteVmfsVolumeStateCompleted {
			add {
				DeleteVmfsVolumeStateCompletedEventHandler DeleteVmfsVolumeStateCompleted2 = this.deleteVmfsVolumeStateCompleted;
				DeleteVmfsVolumeStateCompletedEventHandler DeleteVmfsVolumeStateCompleted3;
				do {
					DeleteVmfsVolumeStateCompleted3 = DeleteVmfsVolumeStateCompleted2;
					DeleteVmfsVolumeStateCompletedEventHandler value2 = (DeleteVmfsVolumeStateCompletedEventHandler)System.Delegate.Combine(DeleteVmfsVolumeStateCompleted3, value);
					DeleteVmfsVolumeStateCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.deleteVmfsVolumeStateCompleted, value2, DeleteVmfsVolumeStateCompleted3);
				}
				while ((object)DeleteVmfsVolumeStateCompleted2 != (object)DeleteVmfsVolumeStateCompleted3);
			}
			remove {
				DeleteVmfsVolumeStateCompletedEventHandler DeleteVmfsVolumeStateCompleted2 = this.deleteVmfsVolumeStateCompleted;
				DeleteVmfsVolumeStateCompletedEventHandler DeleteVmfsVolumeStateCompleted3;
				do {
					DeleteVmfsVolumeStateCompleted3 = DeleteVmfsVolumeStateCompleted2;
					DeleteVmfsVolumeStateCompletedEventHandler value2 = (DeleteVmfsVolumeStateCompletedEventHandler)System.Delegate.Remove(DeleteVmfsVolumeStateCompleted3, value);
					DeleteVmfsVolumeStateCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.deleteVmfsVolumeStateCompleted, value2, DeleteVmfsVolumeStateCompleted3);
				}
				while ((object)DeleteVmfsVolumeStateCompleted2 != (object)DeleteVmfsVolumeStateCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VMFS rescan finishes.
		/// </summary>
		public event RescanVmfsCompletedEventHandler RescanVmfsCompleted {
			add {
				RescanVmfsCompletedEventHandler RescanVmfsCompleted2 = this.rescanVmfsCompleted;
				RescanVmfsCompletedEventHandler RescanVmfsCompleted3;
				do {
					RescanVmfsCompleted3 = RescanVmfsCompleted2;
					RescanVmfsCompletedEventHandler value2 = (RescanVmfsCompletedEventHandler)System.Delegate.Combine(RescanVmfsCompleted3, value);
					// A handler added while the event is being raised is not called for that
					// raise, because the raiser invokes the list it already read.
					RescanVmfsCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.rescanVmfsCompleted, value2, RescanVmfsCompleted3);
				}
				while ((object)RescanVmfsCompleted2 != (object)RescanVmfsCompleted3);
			}
			remove {
				RescanVmfsCompletedEventHandler RescanVmfsCompleted2 = this.rescanVmfsCompleted;
				RescanVmfsCompletedEventHandler RescanVmfsCompleted3;
				do {
					RescanVmfsCompleted3 = RescanVmfsCompleted2;
					RescanVmfsCompletedEventHandler value2 = (RescanVmfsCompletedEventHandler)System.Delegate.Remove(RescanVmfsCompleted3, value);
					RescanVmfsCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.rescanVmfsCompleted, value2, RescanVmfsCompleted3);
				}
				while ((object)RescanVmfsCompleted2 != (object)RescanVmfsCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VMFS extent attach finishes.
		/// </summary>
		public event AttachVmfsExtentCompletedEventHandler AttachVmfsExtentCompleted {
			add {
				AttachVmfsExtentCompletedEventHandler AttachVmfsExtentCompleted2 = this.attachVmfsExtentCompleted;
				AttachVmfsExtentCompletedEventHandler AttachVmfsExtentCompleted3;
				do {
					AttachVmfsExtentCompleted3 = AttachVmfsExtentCompleted2;
					AttachVmfsExtentCompletedEventHandler value2 = (AttachVmfsExtentCompletedEventHandler)System.Delegate.Combine(AttachVmfsExtentCompleted3, value);
					AttachVmfsExtentCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.attachVmfsExtentCompleted, value2, AttachVmfsExtentCompleted3);
				}
				while ((object)AttachVmfsExtentCompleted2 != (object)AttachVmfsExtentCompleted3);
			}
			remove {
				AttachVmfsExtentCompletedEventHandler AttachVmfsExtentCompleted2 = this.attachVmfsExtentCompleted;
				AttachVmfsExtentCompletedEventHandler AttachVmfsExtentCompleted3;
				do {
					AttachVmfsExtentCompleted3 = AttachVmfsExtentCompleted2;
					AttachVmfsExtentCompletedEventHandler value2 = (AttachVmfsExtentCompletedEventHandler)System.Delegate.Remove(AttachVmfsExtentCompleted3, value);
					// A handler removed during a raise may still be called once if the raiser read
					// the list before the removal was published.
					AttachVmfsExtentCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.attachVmfsExtentCompleted, value2, AttachVmfsExtentCompleted3);
				}
				while ((object)AttachVmfsExtentCompleted2 != (object)AttachVmfsExtentCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VMFS extent expansion finishes.
		/// </summary>
		public event ExpandVmfsExtentCompletedEventHandler ExpandVmfsExtentCompleted {
			add {
				ExpandVmfsExtentCompletedEventHandler ExpandVmfsExtentCompleted2 = this.expandVmfsExtentCompleted;
				ExpandVmfsExtentCompletedEventHandler ExpandVmfsExtentCompleted3;
				do {
					ExpandVmfsExtentCompleted3 = ExpandVmfsExtentCompleted2;
					ExpandVmfsExtentCompletedEventHandler value2 = (ExpandVmfsExtentCompletedEventHandler)System.Delegate.Combine(ExpandVmfsExtentCompleted3, value);
					ExpandVmfsExtentCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.expandVmfsExtentCompleted, value2, ExpandVmfsExtentCompleted3);
				}
				while ((object)ExpandVmfsExtentCompleted2 != (object)ExpandVmfsExtentCompleted3);
			}
			remove {
				ExpandVmfsExtentCompletedEventHandler ExpandVmfsExtentCompleted2 = this.expandVmfsExtentCompleted;
				ExpandVmfsExtentCompletedEventHandler ExpandVmfsExtentCompleted3;
				do {
					ExpandVmfsExtentCompleted3 = ExpandVmfsExtentCompleted2;
					ExpandVmfsExtentCompletedEventHandler value2 = (ExpandVmfsExtentCompletedEventHandler)System.Delegate.Remove(ExpandVmfsExtentCompleted3, value);
					ExpandVmfsExtentCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.expandVmfsExtentCompleted, value2, ExpandVmfsExtentCompleted3);
				}
				while ((object)ExpandVmfsExtentCompleted2 != (object)ExpandVmfsExtentCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VMFS upgrade finishes.
		/// </summary>
		public event UpgradeVmfsCompletedEventHandler UpgradeVmfsCompleted {
			add {
				UpgradeVmfsCompletedEventHandler UpgradeVmfsCompleted2 = this.upgradeVmfsCompleted;
				UpgradeVmfsCompletedEventHandler UpgradeVmfsCompleted3;
				do {
					UpgradeVmfsCompleted3 = UpgradeVmfsCompleted2;
					UpgradeVmfsCompletedEventHandler value2 = (UpgradeVmfsCompletedEventHandler)System.Delegate.Combine(UpgradeVmfsCompleted3, value);
					UpgradeVmfsCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.upgradeVmfsCompleted, value2, UpgradeVmfsCompleted3);
				}
				while ((object)UpgradeVmfsCompleted2 != (object)UpgradeVmfsCompleted3);
			}
			remove {
				UpgradeVmfsCompletedEventHandler UpgradeVmfsCompleted2 = this.upgradeVmfsCompleted;
				UpgradeVmfsCompletedEventHandler UpgradeVmfsCompleted3;
				do {
					UpgradeVmfsCompleted3 = UpgradeVmfsCompleted2;
					UpgradeVmfsCompletedEventHandler value2 = (UpgradeVmfsCompletedEventHandler)System.Delegate.Remove(UpgradeVmfsCompleted3, value);
					// The loop exits on reference equality with the snapshot. Two different lists
					// that happen to hold equal handlers are still treated as different.
					UpgradeVmfsCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.upgradeVmfsCompleted, value2, UpgradeVmfsCompleted3);
				}
				while ((object)UpgradeVmfsCompleted2 != (object)UpgradeVmfsCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous VM layout upgrade finishes.
		/// </summary>
		public event UpgradeVmLayoutCompletedEventHandler UpgradeVmLayoutCompleted {
			add {
				UpgradeVmLayoutCompletedEventHandler UpgradeVmLayoutCompleted2 = this.upgradeVmLayoutCompleted;
				UpgradeVmLayoutCompletedEventHandler UpgradeVmLayoutCompleted3;
				do {
					UpgradeVmLayoutCompleted3 = UpgradeVmLayoutCompleted2;
					UpgradeVmLayoutCompletedEventHandler value2 = (UpgradeVmLayoutCompletedEventHandler)System.Delegate.Combine(UpgradeVmLayoutCompleted3, value);
					UpgradeVmLayoutCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.upgradeVmLayoutCompleted, value2, UpgradeVmLayoutCompleted3);
				}
				while ((object)UpgradeVmLayoutCompleted2 != (object)UpgradeVmLayoutCompleted3);
			}
			remove {
				UpgradeVmLayoutCompletedEventHandler UpgradeVmLayoutCompleted2 = this.upgradeVmLayoutCompleted;
				UpgradeVmLayoutCompletedEventHandler UpgradeVmLayoutCompleted3;
				do {
					UpgradeVmLayoutCompleted3 = UpgradeVmLayoutCompleted2;
					UpgradeVmLayoutCompletedEventHandler value2 = (UpgradeVmLayoutCompletedEventHandler)System.Delegate.Remove(UpgradeVmLayoutCompleted3, value);
					UpgradeVmLayoutCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.upgradeVmLayoutCompleted, value2, UpgradeVmLayoutCompleted3);
				}
				while ((object)UpgradeVmLayoutCompleted2 != (object)UpgradeVmLayoutCompleted3);
			}
		}
		
		/// <summary>
		/// Raised when an asynchronous query for unresolved VMFS volumes finishes.
		/// </summary>
		public event QueryUnresolvedVmfsVolumeCompletedEventHandler QueryUnresolvedVmfsVolumeCompleted {
			add {
				QueryUnresolvedVmfsVolumeCompletedEventHandler QueryUnresolvedVmfsVolumeCompleted2 = this.queryUnresolvedVmfsVolumeCompleted;
				QueryUnresolvedVmfsVolumeCompletedEventHandler QueryUnresolvedVmfsVolumeCompleted3;
				do {
					QueryUnresolvedVmfsVolumeCompleted3 = QueryUnresolvedVmfsVolumeCompleted2;
					QueryUnresolvedVmfsVolumeCompletedEventHandler value2 = (QueryUnresolvedVmfsVolumeCompletedEventHandler)System.Delegate.Combine(QueryUnresolvedVmfsVolumeCompleted3, value);
					QueryUnresolvedVmfsVolumeCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.queryUnresolvedVmfsVolumeCompleted, value2, QueryUnresolvedVmfsVolumeCompleted3);
				}
				while ((object)QueryUnresolvedVmfsVolumeCompleted2 != (object)QueryUnresolvedVmfsVolumeCompleted3);
			}
			remove {
				QueryUnresolvedVmfsVolumeCompletedEventHandler QueryUnresolvedVmfsVolumeCompleted2 = this.queryUnresolvedVmfsVolumeCompleted;
				QueryUnresolvedVmfsVolumeCompletedEventHandler QueryUnresolvedVmfsVolumeCompleted3;
				do {
					QueryUnresolvedVmfsVolumeCompleted3 = QueryUnresolvedVmfsVolumeCompleted2;
					QueryUnresolvedVmfsVolumeCompletedEventHandler value2 = (QueryUnresolvedVmfsVolumeCompletedEventHandler)System.Delegate.Remove(QueryUnresolvedVmfsVolumeCompleted3, value);
					// As with the other events, an unsubscribe that finds nothing to remove leaves
					// the field unchanged, apart from writing back the same reference.
					QueryUnresolvedVmfsVolumeCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.queryUnresolvedVmfsVolumeCompleted, value2, QueryUnresolvedVmfsVolumeCompleted3);
				}
				while ((object)QueryUnresolvedVmfsVolumeCompleted2 != (object)QueryUnresolvedVmfsVolumeCompleted3);
			}
		}
	}
}
