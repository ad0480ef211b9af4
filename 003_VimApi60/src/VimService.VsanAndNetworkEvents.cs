/*
 * Keeps the subscriber lists for 26 completion events of the VimService SOAP client class. Each
 * event stores its handlers in one private delegate field, and in this code only that event's add
 * and remove accessors write to it. Both accessors take a snapshot of the field and build a new
 * combined delegate from it. They publish that delegate with Interlocked.CompareExchange and retry
 * when another thread changed the field first, so concurrent subscribe and unsubscribe calls do
 * not erase each other. The accessors need no call order and take no lock.
 */
namespace VimApi_60
{
    using System;
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    
    
    public partial class VimService : System.Web.Services.Protocols.SoapHttpClientProtocol {

        /// <summary>
        /// Backing store for HostConfigureVFlashResourceCompleted. It starts as null and holds the
        /// whole multicast invocation list. The accessors never change a delegate in place; they
        /// swap in a newly built one. Any reader that already captured the old value therefore
        /// keeps a list that does not change under it.
        /// </summary>
        private HostConfigureVFlashResourceCompletedEventHandler HostConfigureVFlashResourceCompletedField;

        private HostRemoveVFlashResourceCompletedEventHandler HostRemoveVFlashResourceCompletedField;

        private HostConfigVFlashCacheCompletedEventHandler HostConfigVFlashCacheCompletedField;

        private HostGetVFlashModuleDefaultConfigCompletedEventHandler HostGetVFlashModuleDefaultConfigCompletedField;

        /// <summary>
        /// This field, like the others here, is written only through Interlocked.CompareExchange in
        /// its event's accessors. A plain assignment from elsewhere would skip the retry loop and
        /// could silently discard a subscription that another thread makes at the same moment.
        /// </summary>
        private UpdateIpConfigCompletedEventHandler UpdateIpConfigCompletedField;

        private SelectVnicCompletedEventHandler SelectVnicCompletedField;

        private DeselectVnicCompletedEventHandler DeselectVnicCompletedField;

        private QueryNetConfigCompletedEventHandler QueryNetConfigCompletedField;

        private SelectVnicForNicTypeCompletedEventHandler SelectVnicForNicTypeCompletedField;

        private DeselectVnicForNicTypeCompletedEventHandler DeselectVnicForNicTypeCompletedField;

        /// <summary>
        /// The field's delegate type must match the event's type. CompareExchange&lt;T&gt; is
        /// instantiated with that type, and the cast around Delegate.Combine and Delegate.Remove
        /// converts the result back to it.
        /// </summary>
        private QueryCmmdsCompletedEventHandler QueryCmmdsCompletedField;

        private QueryPhysicalVsanDisksCompletedEventHandler QueryPhysicalVsanDisksCompletedField;

        private QueryVsanObjectsCompletedEventHandler QueryVsanObjectsCompletedField;

        private QueryObjectsOnPhysicalVsanDiskCompletedEventHandler QueryObjectsOnPhysicalVsanDiskCompletedField;

        private AbdicateDomOwnershipCompletedEventHandler AbdicateDomOwnershipCompletedField;

        private QueryVsanStatisticsCompletedEventHandler QueryVsanStatisticsCompletedField;

        private ReconfigureDomObjectCompletedEventHandler ReconfigureDomObjectCompletedField;

        private QuerySyncingVsanObjectsCompletedEventHandler QuerySyncingVsanObjectsCompletedField;

        private RunVsanPhysicalDiskDiagnosticsCompletedEventHandler RunVsanPhysicalDiskDiagnosticsCompletedField;

        private GetVsanObjExtAttrsCompletedEventHandler GetVsanObjExtAttrsCompletedField;

        private ReconfigurationSatisfiableCompletedEventHandler ReconfigurationSatisfiableCompletedField;

        private CanProvisionObjectsCompletedEventHandler CanProvisionObjectsCompletedField;

        private DeleteVsanObjectsCompletedEventHandler DeleteVsanObjectsCompletedField;

        private UpgradeVsanObjectsCompletedEventHandler UpgradeVsanObjectsCompletedField;

        private QueryVsanObjectUuidsByFilterCompletedEventHandler QueryVsanObjectUuidsByFilterCompletedField;

        /// <summary>
        /// Last of the 26 backing fields. A new event added alongside them needs its own field and
        /// an accessor pair that follows the same read, combine and compare-exchange steps;
        /// otherwise concurrent subscriptions to it could be lost.
        /// </summary>
        private QueryDisksForVsanCompletedEventHandler QueryDisksForVsanCompletedField;

        /// <remarks/>
        public event HostConfigureVFlashResourceCompletedEventHandler HostConfigureVFlashResourceCompleted {
            // Subscribing runs an optimistic loop. It reads the current list, builds a new list
            // with the handler appended, and publishes it only if nobody changed the field in
            // between. If someone did, the loop starts again from the value the other thread
            // wrote.
            add {
                // A single plain read of the field seeds the loop. Later passes take their
                // starting value from what CompareExchange returns, so the loop does not read the
                // field again.
                HostConfigureVFlashResourceCompletedEventHandler current = this.HostConfigureVFlashResourceCompletedField;
                HostConfigureVFlashResourceCompletedEventHandler previous;
                do {
                    // previous keeps the exact snapshot this pass builds from. CompareExchange
                    // compares the field against this reference, so previous must not change
                    // within a pass.
                    previous = current;
                    // Delegate.Combine returns a new delegate and leaves previous untouched. When
                    // previous is null (no subscribers yet), the result is just value. When value
                    // is null, the result is previous, so subscribing null changes nothing. The
                    // cast is needed because Combine returns the base Delegate type.
                    HostConfigureVFlashResourceCompletedEventHandler updated = ((HostConfigureVFlashResourceCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    // The store of updated happens only if the field still holds previous, and the
                    // call returns what the field held at that moment. Example: thread 1 reads A
                    // and builds A+B, while thread 2 reads A, builds A+C and stores it first.
                    // Thread 1 gets back A+C, sees it differs from A, retries and stores A+C+B, so
                    // both handlers survive.
                    current = System.Threading.Interlocked.CompareExchange(ref this.HostConfigureVFlashResourceCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            // Unsubscribing mirrors the add path, with Delegate.Remove in place of Combine. A
            // removal that races with an add on another thread therefore retries instead of
            // overwriting the added handler.
            remove {
                HostConfigureVFlashResourceCompletedEventHandler current = this.HostConfigureVFlashResourceCompletedField;
                HostConfigureVFlashResourceCompletedEventHandler previous;
                do {
                    previous = current;
                    // Delegate.Remove drops the last occurrence of value's invocation list.
                    // Example: with A+B+A subscribed, removing A leaves A+B. If value is not
                    // present, the result is previous itself. Removing the only handler yields
                    // null, which puts the event back in its no-subscriber state.
                    HostConfigureVFlashResourceCompletedEventHandler updated = ((HostConfigureVFlashResourceCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    // When the handler was absent, updated is the same reference as previous. The
                    // exchange then writes back the value already there and, if no other thread
                    // interferes, the loop ends after one pass.
                    current = System.Threading.Interlocked.CompareExchange(ref this.HostConfigureVFlashResourceCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event HostRemoveVFlashResourceCompletedEventHandler HostRemoveVFlashResourceCompleted {
            // Subscribing the same handler twice to HostRemoveVFlashResourceCompleted stores it
            // twice. It then appears twice in the invocation list and takes two removals to clear.
            add {
                HostRemoveVFlashResourceCompletedEventHandler current = this.HostRemoveVFlashResourceCompletedField;
                HostRemoveVFlashResourceCompletedEventHandler previous;
                do {
                    previous = current;
                    // Combine appends value after the handlers already in previous. Invoking the
                    // combined delegate therefore runs handlers in the order they were subscribed.
                    HostRemoveVFlashResourceCompletedEventHandler updated = ((HostRemoveVFlashResourceCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.HostRemoveVFlashResourceCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            // Removal matches handlers by target object and method, not by delegate instance. A
            // freshly created delegate for the same method on the same object removes an earlier
            // subscription.
            remove {
                HostRemoveVFlashResourceCompletedEventHandler current = this.HostRemoveVFlashResourceCompletedField;
                HostRemoveVFlashResourceCompletedEventHandler previous;
                do {
                    previous = current;
                    HostRemoveVFlashResourceCompletedEventHandler updated = ((HostRemoveVFlashResourceCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    // Suppose another thread subscribes between the read and this exchange. The
                    // return value is then that thread's list, and the retry removes value from
                    // it, so the new subscriber stays.
                    current = System.Threading.Interlocked.CompareExchange(ref this.HostRemoveVFlashResourceCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event HostConfigVFlashCacheCompletedEventHandler HostConfigVFlashCacheCompleted {
            // The do-while makes at least one exchange attempt even when the field is null.
            // CompareExchange treats null as an ordinary expected value: with null expected and
            // null found, updated is stored on the first pass.
            add {
                HostConfigVFlashCacheCompletedEventHandler current = this.HostConfigVFlashCacheCompletedField;
                HostConfigVFlashCacheCompletedEventHandler previous;
                do {
                    previous = current;
                    HostConfigVFlashCacheCompletedEventHandler updated = ((HostConfigVFlashCacheCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.HostConfigVFlashCacheCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            // The loop has no retry cap. It ends as soon as one attempt finds the field unchanged;
            // under contention that can take several passes, each rebuilding the list from the
            // latest value.
            remove {
                HostConfigVFlashCacheCompletedEventHandler current = this.HostConfigVFlashCacheCompletedField;
                HostConfigVFlashCacheCompletedEventHandler previous;
                do {
                    previous = current;
                    HostConfigVFlashCacheCompletedEventHandler updated = ((HostConfigVFlashCacheCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.HostConfigVFlashCacheCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event HostGetVFlashModuleDefaultConfigCompletedEventHandler HostGetVFlashModuleDefaultConfigCompleted {
            add {
                HostGetVFlashModuleDefaultConfigCompletedEventHandler current = this.HostGetVFlashModuleDefaultConfigCompletedField;
                HostGetVFlashModuleDefaultConfigCompletedEventHandler previous;
                do {
                    previous = current;
                    HostGetVFlashModuleDefaultConfigCompletedEventHandler updated = ((HostGetVFlashModuleDefaultConfigCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    // The loop test after this call uses ReferenceEquals because CompareExchange
                    // compares references. Delegate equality compares invocation lists by content,
                    // so a distinct but equal-looking list would end the loop without anything
                    // having been stored.
                    current = System.Threading.Interlocked.CompareExchange(ref this.HostGetVFlashModuleDefaultConfigCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                HostGetVFlashModuleDefaultConfigCompletedEventHandler current = this.HostGetVFlashModuleDefaultConfigCompletedField;
                HostGetVFlashModuleDefaultConfigCompletedEventHandler previous;
                do {
                    previous = current;
                    // Removing from a null field has no effect. Delegate.Remove(null, value)
                    // returns null, the exchange stores null over null, and the event stays empty.
                    HostGetVFlashModuleDefaultConfigCompletedEventHandler updated = ((HostGetVFlashModuleDefaultConfigCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.HostGetVFlashModuleDefaultConfigCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event UpdateIpConfigCompletedEventHandler UpdateIpConfigCompleted {
            // The first plain read of the field may be slightly out of date. That is acceptable
            // because CompareExchange rejects an out-of-date snapshot and hands back the live
            // value for the retry.
            add {
                UpdateIpConfigCompletedEventHandler current = this.UpdateIpConfigCompletedField;
                UpdateIpConfigCompletedEventHandler previous;
                do {
                    previous = current;
                    UpdateIpConfigCompletedEventHandler updated = ((UpdateIpConfigCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    // Interlocked.CompareExchange is a full memory barrier. Once it succeeds, the
                    // new list is visible to threads that read the field afterwards.
                    current = System.Threading.Interlocked.CompareExchange(ref this.UpdateIpConfigCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            // A handler removed here can still run once if another thread captured the old list
            // before this exchange. The swap does not alter that captured delegate.
            remove {
                UpdateIpConfigCompletedEventHandler current = this.UpdateIpConfigCompletedField;
                UpdateIpConfigCompletedEventHandler previous;
                do {
                    previous = current;
                    UpdateIpConfigCompletedEventHandler updated = ((UpdateIpConfigCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.UpdateIpConfigCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event SelectVnicCompletedEventHandler SelectVnicCompleted {
            add {
                SelectVnicCompletedEventHandler current = this.SelectVnicCompletedField;
                SelectVnicCompletedEventHandler previous;
                do {
                    previous = current;
                    // Combining with a value that is itself multicast flattens it. Each handler in
                    // value's invocation list is appended in order after previous's handlers.
                    SelectVnicCompletedEventHandler updated = ((SelectVnicCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.SelectVnicCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                SelectVnicCompletedEventHandler current = this.SelectVnicCompletedField;
                SelectVnicCompletedEventHandler previous;
                do {
                    previous = current;
                    // When value is multicast, Remove takes it out only if its whole invocation
                    // list appears as a contiguous run in previous. Its handlers are not removed
                    // one by one when they are scattered.
                    SelectVnicCompletedEventHandler updated = ((SelectVnicCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.SelectVnicCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event DeselectVnicCompletedEventHandler DeselectVnicCompleted {
            add {
                DeselectVnicCompletedEventHandler current = this.DeselectVnicCompletedField;
                DeselectVnicCompletedEventHandler previous;
                do {
                    previous = current;
                    DeselectVnicCompletedEventHandler updated = ((DeselectVnicCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    // updated is always computed from previous, never from current. A failed
                    // exchange therefore never publishes a list built from an outdated snapshot.
                    current = System.Threading.Interlocked.CompareExchange(ref this.DeselectVnicCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                DeselectVnicCompletedEventHandler current = this.DeselectVnicCompletedField;
                DeselectVnicCompletedEventHandler previous;
                do {
                    previous = current;
                    DeselectVnicCompletedEventHandler updated = ((DeselectVnicCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.DeselectVnicCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event QueryNetConfigCompletedEventHandler QueryNetConfigCompleted {
            // Each event has its own field and its own loop. Contention on QueryNetConfigCompleted
            // never forces retries in another event's accessors.
            add {
                QueryNetConfigCompletedEventHandler current = this.QueryNetConfigCompletedField;
                QueryNetConfigCompletedEventHandler previous;
                do {
                    previous = current;
                    QueryNetConfigCompletedEventHandler updated = ((QueryNetConfigCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QueryNetConfigCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                QueryNetConfigCompletedEventHandler current = this.QueryNetConfigCompletedField;
                QueryNetConfigCompletedEventHandler previous;
                do {
                    previous = current;
                    QueryNetConfigCompletedEventHandler updated = ((QueryNetConfigCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QueryNetConfigCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event SelectVnicForNicTypeCompletedEventHandler SelectVnicForNicTypeCompleted {
            // The add accessor for SelectVnicForNicTypeCompleted returns only after a list that
            // contains its handler has been stored. The field never holds a partly built list.
            add {
                SelectVnicForNicTypeCompletedEventHandler current = this.SelectVnicForNicTypeCompletedField;
                SelectVnicForNicTypeCompletedEventHandler previous;
                do {
                    previous = current;
                    SelectVnicForNicTypeCompletedEventHandler updated = ((SelectVnicForNicTypeCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.SelectVnicForNicTypeCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            // Removing a handler that was never subscribed leaves the list as it was and raises no
            // error.
            remove {
                SelectVnicForNicTypeCompletedEventHandler current = this.SelectVnicForNicTypeCompletedField;
                SelectVnicForNicTypeCompletedEventHandler previous;
                do {
                    previous = current;
                    SelectVnicForNicTypeCompletedEventHandler updated = ((SelectVnicForNicTypeCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.SelectVnicForNicTypeCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event DeselectVnicForNicTypeCompletedEventHandler DeselectVnicForNicTypeCompleted {
            add {
                DeselectVnicForNicTypeCompletedEventHandler current = this.DeselectVnicForNicTypeCompletedField;
                DeselectVnicForNicTypeCompletedEventHandler previous;
                do {
                    previous = current;
                    DeselectVnicForNicTypeCompletedEventHandler updated = ((DeselectVnicForNicTypeCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    // Reference writes are atomic. Any thread reading this field sees either the
                    // whole old list or the whole new one, never a mix.
                    current = System.Threading.Interlocked.CompareExchange(ref this.DeselectVnicForNicTypeCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                DeselectVnicForNicTypeCompletedEventHandler current = this.DeselectVnicForNicTypeCompletedField;
                DeselectVnicForNicTypeCompletedEventHandler previous;
                do {
                    previous = current;
                    // Remove pairs with the add above. After H is subscribed once and removed
                    // once, the field holds the list that preceded H, or null if H was the only
                    // handler.
                    DeselectVnicForNicTypeCompletedEventHandler updated = ((DeselectVnicForNicTypeCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.DeselectVnicForNicTypeCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event QueryCmmdsCompletedEventHandler QueryCmmdsCompleted {
            // These accessors only edit the list and never invoke it. A handler that throws has no
            // effect on subscribing or unsubscribing.
            add {
                QueryCmmdsCompletedEventHandler current = this.QueryCmmdsCompletedField;
                QueryCmmdsCompletedEventHandler previous;
                do {
                    previous = current;
                    QueryCmmdsCompletedEventHandler updated = ((QueryCmmdsCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QueryCmmdsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                QueryCmmdsCompletedEventHandler current = this.QueryCmmdsCompletedField;
                QueryCmmdsCompletedEventHandler previous;
                do {
                    previous = current;
                    QueryCmmdsCompletedEventHandler updated = ((QueryCmmdsCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QueryCmmdsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event QueryPhysicalVsanDisksCompletedEventHandler QueryPhysicalVsanDisksCompleted {
            // The three locals have distinct roles. current is the latest observed field value,
            // previous is the snapshot a pass builds from, and updated is the candidate to store.
            add {
                QueryPhysicalVsanDisksCompletedEventHandler current = this.QueryPhysicalVsanDisksCompletedField;
                QueryPhysicalVsanDisksCompletedEventHandler previous;
                do {
                    previous = current;
                    QueryPhysicalVsanDisksCompletedEventHandler updated = ((QueryPhysicalVsanDisksCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QueryPhysicalVsanDisksCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                QueryPhysicalVsanDisksCompletedEventHandler current = this.QueryPhysicalVsanDisksCompletedField;
                QueryPhysicalVsanDisksCompletedEventHandler previous;
                do {
                    previous = current;
                    QueryPhysicalVsanDisksCompletedEventHandler updated = ((QueryPhysicalVsanDisksCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QueryPhysicalVsanDisksCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event QueryVsanObjectsCompletedEventHandler QueryVsanObjectsCompleted {
            add {
                QueryVsanObjectsCompletedEventHandler current = this.QueryVsanObjectsCompletedField;
                QueryVsanObjectsCompletedEventHandler previous;
                do {
                    previous = current;
                    QueryVsanObjectsCompletedEventHandler updated = ((QueryVsanObjectsCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QueryVsanObjectsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                QueryVsanObjectsCompletedEventHandler current = this.QueryVsanObjectsCompletedField;
                QueryVsanObjectsCompletedEventHandler previous;
                do {
                    previous = current;
                    QueryVsanObjectsCompletedEventHandler updated = ((QueryVsanObjectsCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QueryVsanObjectsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event QueryObjectsOnPhysicalVsanDiskCompletedEventHandler QueryObjectsOnPhysicalVsanDiskCompleted {
            add {
                QueryObjectsOnPhysicalVsanDiskCompletedEventHandler current = this.QueryObjectsOnPhysicalVsanDiskCompletedField;
                QueryObjectsOnPhysicalVsanDiskCompletedEventHandler previous;
                do {
                    previous = current;
                    QueryObjectsOnPhysicalVsanDiskCompletedEventHandler updated = ((QueryObjectsOnPhysicalVsanDiskCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QueryObjectsOnPhysicalVsanDiskCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                QueryObjectsOnPhysicalVsanDiskCompletedEventHandler current = this.QueryObjectsOnPhysicalVsanDiskCompletedField;
                QueryObjectsOnPhysicalVsanDiskCompletedEventHandler previous;
                do {
                    previous = current;
                    QueryObjectsOnPhysicalVsanDiskCompletedEventHandler updated = ((QueryObjectsOnPhysicalVsanDiskCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QueryObjectsOnPhysicalVsanDiskCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event AbdicateDomOwnershipCompletedEventHandler AbdicateDomOwnershipCompleted {
            // The field is the only shared state these accessors touch. Combine may allocate a new
            // delegate on each pass, including retries.
            add {
                AbdicateDomOwnershipCompletedEventHandler current = this.AbdicateDomOwnershipCompletedField;
                AbdicateDomOwnershipCompletedEventHandler previous;
                do {
                    previous = current;
                    AbdicateDomOwnershipCompletedEventHandler updated = ((AbdicateDomOwnershipCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.AbdicateDomOwnershipCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                AbdicateDomOwnershipCompletedEventHandler current = this.AbdicateDomOwnershipCompletedField;
                AbdicateDomOwnershipCompletedEventHandler previous;
                do {
                    previous = current;
                    AbdicateDomOwnershipCompletedEventHandler updated = ((AbdicateDomOwnershipCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.AbdicateDomOwnershipCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event QueryVsanStatisticsCompletedEventHandler QueryVsanStatisticsCompleted {
            add {
                QueryVsanStatisticsCompletedEventHandler current = this.QueryVsanStatisticsCompletedField;
                QueryVsanStatisticsCompletedEventHandler previous;
                do {
                    previous = current;
                    QueryVsanStatisticsCompletedEventHandler updated = ((QueryVsanStatisticsCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QueryVsanStatisticsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                QueryVsanStatisticsCompletedEventHandler current = this.QueryVsanStatisticsCompletedField;
                QueryVsanStatisticsCompletedEventHandler previous;
                do {
                    previous = current;
                    QueryVsanStatisticsCompletedEventHandler updated = ((QueryVsanStatisticsCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QueryVsanStatisticsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event ReconfigureDomObjectCompletedEventHandler ReconfigureDomObjectCompleted {
            // An add racing with a remove resolves the same way. Example: the field holds A+B, and
            // thread 1 removes A and builds B. Thread 2 adds C and stores A+B+C first. Thread 1
            // then retries from A+B+C and stores B+C.
            add {
                ReconfigureDomObjectCompletedEventHandler current = this.ReconfigureDomObjectCompletedField;
                ReconfigureDomObjectCompletedEventHandler previous;
                do {
                    previous = current;
                    ReconfigureDomObjectCompletedEventHandler updated = ((ReconfigureDomObjectCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.ReconfigureDomObjectCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                ReconfigureDomObjectCompletedEventHandler current = this.ReconfigureDomObjectCompletedField;
                ReconfigureDomObjectCompletedEventHandler previous;
                do {
                    previous = current;
                    ReconfigureDomObjectCompletedEventHandler updated = ((ReconfigureDomObjectCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.ReconfigureDomObjectCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event QuerySyncingVsanObjectsCompletedEventHandler QuerySyncingVsanObjectsCompleted {
            add {
                QuerySyncingVsanObjectsCompletedEventHandler current = this.QuerySyncingVsanObjectsCompletedField;
                QuerySyncingVsanObjectsCompletedEventHandler previous;
                do {
                    previous = current;
                    QuerySyncingVsanObjectsCompletedEventHandler updated = ((QuerySyncingVsanObjectsCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QuerySyncingVsanObjectsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            // Two removes can also race. Example: the field holds A+B, one thread removes A and
            // another removes B. Whichever exchange lands second retries from the remaining
            // handler and stores null, leaving no subscribers.
            remove {
                QuerySyncingVsanObjectsCompletedEventHandler current = this.QuerySyncingVsanObjectsCompletedField;
                QuerySyncingVsanObjectsCompletedEventHandler previous;
                do {
                    previous = current;
                    QuerySyncingVsanObjectsCompletedEventHandler updated = ((QuerySyncingVsanObjectsCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QuerySyncingVsanObjectsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event RunVsanPhysicalDiskDiagnosticsCompletedEventHandler RunVsanPhysicalDiskDiagnosticsCompleted {
            add {
                RunVsanPhysicalDiskDiagnosticsCompletedEventHandler current = this.RunVsanPhysicalDiskDiagnosticsCompletedField;
                RunVsanPhysicalDiskDiagnosticsCompletedEventHandler previous;
                do {
                    previous = current;
                    RunVsanPhysicalDiskDiagnosticsCompletedEventHandler updated = ((RunVsanPhysicalDiskDiagnosticsCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    // A retry discards the candidate list from the failed pass. That list was
                    // never stored in the field, so no other thread sees it.
                    current = System.Threading.Interlocked.CompareExchange(ref this.RunVsanPhysicalDiskDiagnosticsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                RunVsanPhysicalDiskDiagnosticsCompletedEventHandler current = this.RunVsanPhysicalDiskDiagnosticsCompletedField;
                RunVsanPhysicalDiskDiagnosticsCompletedEventHandler previous;
                do {
                    previous = current;
                    RunVsanPhysicalDiskDiagnosticsCompletedEventHandler updated = ((RunVsanPhysicalDiskDiagnosticsCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.RunVsanPhysicalDiskDiagnosticsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event GetVsanObjExtAttrsCompletedEventHandler GetVsanObjExtAttrsCompleted {
            // The first subscription to GetVsanObjExtAttrsCompleted turns the field from null into
            // the handler itself. There is no separate empty-list object.
            add {
                GetVsanObjExtAttrsCompletedEventHandler current = this.GetVsanObjExtAttrsCompletedField;
                GetVsanObjExtAttrsCompletedEventHandler previous;
                do {
                    previous = current;
                    GetVsanObjExtAttrsCompletedEventHandler updated = ((GetVsanObjExtAttrsCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.GetVsanObjExtAttrsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                GetVsanObjExtAttrsCompletedEventHandler current = this.GetVsanObjExtAttrsCompletedField;
                GetVsanObjExtAttrsCompletedEventHandler previous;
                do {
                    previous = current;
                    GetVsanObjExtAttrsCompletedEventHandler updated = ((GetVsanObjExtAttrsCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.GetVsanObjExtAttrsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event ReconfigurationSatisfiableCompletedEventHandler ReconfigurationSatisfiableCompleted {
            add {
                ReconfigurationSatisfiableCompletedEventHandler current = this.ReconfigurationSatisfiableCompletedField;
                ReconfigurationSatisfiableCompletedEventHandler previous;
                do {
                    previous = current;
                    ReconfigurationSatisfiableCompletedEventHandler updated = ((ReconfigurationSatisfiableCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.ReconfigurationSatisfiableCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                ReconfigurationSatisfiableCompletedEventHandler current = this.ReconfigurationSatisfiableCompletedField;
                ReconfigurationSatisfiableCompletedEventHandler previous;
                do {
                    previous = current;
                    ReconfigurationSatisfiableCompletedEventHandler updated = ((ReconfigurationSatisfiableCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.ReconfigurationSatisfiableCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event CanProvisionObjectsCompletedEventHandler CanProvisionObjectsCompleted {
            // No lock is held, so this accessor can be called from any thread without deadlocking.
            // That includes a thread that is currently running one of this event's handlers.
            add {
                CanProvisionObjectsCompletedEventHandler current = this.CanProvisionObjectsCompletedField;
                CanProvisionObjectsCompletedEventHandler previous;
                do {
                    previous = current;
                    CanProvisionObjectsCompletedEventHandler updated = ((CanProvisionObjectsCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.CanProvisionObjectsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                CanProvisionObjectsCompletedEventHandler current = this.CanProvisionObjectsCompletedField;
                CanProvisionObjectsCompletedEventHandler previous;
                do {
                    previous = current;
                    CanProvisionObjectsCompletedEventHandler updated = ((CanProvisionObjectsCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.CanProvisionObjectsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event DeleteVsanObjectsCompletedEventHandler DeleteVsanObjectsCompleted {
            // The invocation list holds a strong reference to each handler's target object. A
            // subscribed target stays reachable as long as this client is reachable and the
            // handler is not removed.
            add {
                DeleteVsanObjectsCompletedEventHandler current = this.DeleteVsanObjectsCompletedField;
                DeleteVsanObjectsCompletedEventHandler previous;
                do {
                    previous = current;
                    DeleteVsanObjectsCompletedEventHandler updated = ((DeleteVsanObjectsCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.DeleteVsanObjectsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                DeleteVsanObjectsCompletedEventHandler current = this.DeleteVsanObjectsCompletedField;
                DeleteVsanObjectsCompletedEventHandler previous;
                do {
                    previous = current;
                    DeleteVsanObjectsCompletedEventHandler updated = ((DeleteVsanObjectsCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.DeleteVsanObjectsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event UpgradeVsanObjectsCompletedEventHandler UpgradeVsanObjectsCompleted {
            add {
                UpgradeVsanObjectsCompletedEventHandler current = this.UpgradeVsanObjectsCompletedField;
                UpgradeVsanObjectsCompletedEventHandler previous;
                do {
                    previous = current;
                    UpgradeVsanObjectsCompletedEventHandler updated = ((UpgradeVsanObjectsCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.UpgradeVsanObjectsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                UpgradeVsanObjectsCompletedEventHandler current = this.UpgradeVsanObjectsCompletedField;
                UpgradeVsanObjectsCompletedEventHandler previous;
                do {
                    previous = current;
                    UpgradeVsanObjectsCompletedEventHandler updated = ((UpgradeVsanObjectsCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.UpgradeVsanObjectsCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event QueryVsanObjectUuidsByFilterCompletedEventHandler QueryVsanObjectUuidsByFilterCompleted {
            // Subscribing to QueryVsanObjectUuidsByFilterCompleted follows the same pattern. Its
            // outcome depends only on this field, not on any of the 25 other fields.
            add {
                QueryVsanObjectUuidsByFilterCompletedEventHandler current = this.QueryVsanObjectUuidsByFilterCompletedField;
                QueryVsanObjectUuidsByFilterCompletedEventHandler previous;
                do {
                    previous = current;
                    QueryVsanObjectUuidsByFilterCompletedEventHandler updated = ((QueryVsanObjectUuidsByFilterCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QueryVsanObjectUuidsByFilterCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            remove {
                QueryVsanObjectUuidsByFilterCompletedEventHandler current = this.QueryVsanObjectUuidsByFilterCompletedField;
                QueryVsanObjectUuidsByFilterCompletedEventHandler previous;
                do {
                    previous = current;
                    QueryVsanObjectUuidsByFilterCompletedEventHandler updated = ((QueryVsanObjectUuidsByFilterCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QueryVsanObjectUuidsByFilterCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }

        /// <remarks/>
        public event QueryDisksForVsanCompletedEventHandler QueryDisksForVsanCompleted {
            // Last event pair here. Its accessors are the only code in this file that writes
            // QueryDisksForVsanCompletedField.
            add {
                QueryDisksForVsanCompletedEventHandler current = this.QueryDisksForVsanCompletedField;
                QueryDisksForVsanCompletedEventHandler previous;
                do {
                    previous = current;
                    QueryDisksForVsanCompletedEventHandler updated = ((QueryDisksForVsanCompletedEventHandler)(System.Delegate.Combine(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QueryDisksForVsanCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
            // As in every remove accessor here, the loop ends once an exchange finds the field
            // still equal to the snapshot it was built from.
            remove {
                QueryDisksForVsanCompletedEventHandler current = this.QueryDisksForVsanCompletedField;
                QueryDisksForVsanCompletedEventHandler previous;
                do {
                    previous = current;
                    QueryDisksForVsanCompletedEventHandler updated = ((QueryDisksForVsanCompletedEventHandler)(System.Delegate.Remove(previous, value)));
                    current = System.Threading.Interlocked.CompareExchange(ref this.QueryDisksForVsanCompletedField, updated, previous);
                } while (!object.ReferenceEquals(current, previous));
            }
        }
    }
}
