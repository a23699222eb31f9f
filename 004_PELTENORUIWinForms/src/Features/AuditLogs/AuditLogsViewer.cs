/*
 * A form for browsing audit log records. The category tree selects one of four views, LoadGrid
 * builds that view's columns, and ReloadCurrentView fetches one page synchronously from the
 * coordinator. Each request is built from the current page number, the page size, and the grid's
 * own sort and filter state, and the result is bound to the grid and the pager. Pager, sort and
 * filter events feed back into ReloadCurrentView through deferred calls, while the shared
 * _isInternalUpdate flag silences those handlers whenever the form itself changes the grid, pager
 * or page-size combo. Export writes the loaded rows, or first reloads every row, to CSV or Excel
 * using the grid's columns.
 */
using Syncfusion.Windows.Forms.Tools;
using Syncfusion.WinForms.Controls;
using Syncfusion.WinForms.DataGrid;
using Syncfusion.WinForms.DataGrid.Enums;
using Syncfusion.WinForms.DataGrid.Events;
using Syncfusion.WinForms.DataGrid.Styles;
using Syncfusion.WinForms.DataPager.Enums;
using Syncfusion.WinForms.DataPager.Events;
using Syncfusion.WinForms.GridCommon;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using PELTENOR.Core.Features.AuditLogs;
using PELTENOR.Core.Features.AuditLogs.Commands;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Logging;
using PELTENOR.Shared;
using PELTENOR.Shared.Export;
using PELTENOR.UI.WinForms.Infrastructure;

namespace PELTENOR.UI.WinForms.Features.AuditLogs
{
    public partial class AuditLogsViewer : SfForm
    {
        /// <summary>
        /// Shared by every instance; created once in the static constructor before any instance
        /// exists.
        /// </summary>
        private static readonly QWLogger _logger;

        /// <summary>
        /// Runs once per type, before the first form is constructed, so logging and module setup
        /// are ready before InitializeComponent runs.
        /// </summary>
        static AuditLogsViewer()
        {
            _logger = new QWLogger(typeof(AuditLogsViewer));
            ModuleInitializer.Initialize();
        }

        /// <summary>
        /// Page size used on first load and restored every time LoadGrid switches views.
        /// </summary>
        private const int DefaultPageSize = 20;
        /// <summary>
        /// Choosing the "all rows" entry asks for confirmation only when the last known total is
        /// above this, e.g. 101 records prompts and 100 does not.
        /// </summary>
        private const int AllPageSizeWarningThreshold = 100;

        /// <summary>
        /// Supplies each page of rows for a request; ReloadCurrentView calls it synchronously on
        /// the UI thread.
        /// </summary>
        private readonly AuditLogUiCoordinator _coordinator = new AuditLogUiCoordinator();
        /// <summary>
        /// Turns the grid's current sort and filter descriptions into the request's Sorts and
        /// Filters for the active view.
        /// </summary>
        private readonly AuditLogUiGridStateBuilder _gridStateBuilder =
            new AuditLogUiGridStateBuilder();

        /// <summary>
        /// Created in InitializeRuntimeComponents; stays null until then, so SetStatus checks it
        /// before writing.
        /// </summary>
        private ToolStripStatusLabel? _statusLabel;

        /// <summary>
        /// Null until the first category is loaded; ReloadCurrentView does nothing while it is
        /// null.
        /// </summary>
        private AuditLogView? _currentView;
        /// <summary>
        /// One-based page number. Pager indexes are zero-based and are converted on the way in and
        /// out.
        /// </summary>
        private int _currentPageNumber = 1;
        /// <summary>
        /// Page size sent in each request; int.MaxValue stands for the "all rows" choice.
        /// </summary>
        private int _currentPageSize = DefaultPageSize;
        /// <summary>
        /// Total from the most recent result. It drives the "all rows" warning and the check of
        /// whether an export has every record.
        /// </summary>
        private int _lastTotalCount;
        /// <summary>
        /// Last numeric page size chosen, used to put the combo back when an "all rows"
        /// confirmation is declined.
        /// </summary>
        private int _lastNonAllPageSize = DefaultPageSize;
        private bool _isAllPageSizeSelected;
        /// <summary>
        /// Set while the form changes the grid, pager or combo itself, so their change handlers
        /// return without reloading.
        /// </summary>
        private bool _isInternalUpdate;
        /// <summary>
        /// Set while BeforeSelect moves the selection from a parent node to its child, so the
        /// nested BeforeSelect passes straight through.
        /// </summary>
        private bool _redirectingNodeSelection;
        /// <summary>
        /// When set, every request is limited to this application and only the Applications branch
        /// of the tree is kept.
        /// </summary>
        private readonly string _applicationFilePath;
        /// <summary>
        /// Top-level tree branch kept when logs are centralized; ignored otherwise.
        /// </summary>
        private readonly AuditLogTypeFilter _centralizedLogTypeFilter;

        public AuditLogsViewer(
            string? applicationFilePath = null,
            AuditLogTypeFilter centralizedLogTypeFilter = AuditLogTypeFilter.All)
        {
            _applicationFilePath = applicationFilePath;
            // With no application path the caller's filter is used after the mapping below. With a
            // path the filter is forced to Applications, e.g. a path plus Users still keeps only
            // Applications.
            _centralizedLogTypeFilter =
                string.IsNullOrWhiteSpace(applicationFilePath) ?
                    centralizedLogTypeFilter switch
                    {
                        // Security and Application (003's names) show the Users and Applications nodes.
                        AuditLogTypeFilter.Security => AuditLogTypeFilter.Users,
                        AuditLogTypeFilter.Application => AuditLogTypeFilter.Applications,
                        _ => centralizedLogTypeFilter
                    } :
                    AuditLogTypeFilter.Applications;

            // Must run first, because the runtime setup below uses the controls it creates.
            InitializeComponent();

            ModuleInitializer.SetFormRuntimeStyle(this);
            InitializeRuntimeComponents();
            WireRuntimeEvents();
        }

        /// <summary>
        /// Runs fire-and-forget from the Load handler. It marks the title while working, restores
        /// it afterwards and reports the outcome. Success shows a completion message and reloads
        /// the current view. A failure that is not "nothing to do" shows a warning. A result that
        /// failed only because there was nothing to do stays silent.
        /// </summary>
        private async void EnsureDataIsMigratedFromUserHistoriesAsync()
        {
            var oldTitle = Text;

            var command = new MigrateUserHistoriesToAuditLogsCommand();
            OperationResult result;

            try
            {
                // Appends a running marker to the title; oldTitle keeps the original so every path
                // below can restore it.
                Text += string.Format(
                    " ({0})",
                    Resources.AuditLogViewer_MigrationRunning);

                // ConfigureAwait(true) resumes on the UI thread, which the Text and MessageBox
                // calls after the await require.
                result = await command.ExecuteAsync()
                    .ConfigureAwait(true);
            }
            catch (Exception ex)
            {
                // The form may have been closed while the command ran; touching it then would act
                // on a disposed control.
                if (IsDisposed || Disposing)
                {
                    return;
                }

                Text = oldTitle;

                MessageBox.Show(
                    ex.Message,
                    Resources.AuditLogViewer_MigrationFailed,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);

                return;
            }

            // Same check on the normal path: the form may have closed during the await.
            if (IsDisposed || Disposing)
            {
                return;
            }

            Text = oldTitle;

            if (!result.Success && !result.IsNothingToDo)
            {
                MessageBox.Show(
                    ResourceFormats.MigrationOfUserHistoriesToAuditLogsFailed(result.Message),
                    Resources.AuditLogViewer_MigrationFailed,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);
            }

            // Reloads so that rows the migration just wrote appear in the view already selected by
            // the Load handler.
            if (result.Success)
            {
                MessageBox.Show(
                    Resources.AuditLogViewer_MigrationCompleted,
                    Resources.AuditLogViewer_Migration,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Information);

                ReloadCurrentView();
            }
        }


        private void InitializeRuntimeComponents()
        {
            // Spring lets the label take the strip's free width so long messages are not cut
            // short.
            _statusLabel = new ToolStripStatusLabel
            {
                Spring = true,
                TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            };

            StatusStrip.Items.Add(_statusLabel);

            DataPager.PageSize = DefaultPageSize;
            // The pager only shows navigation. The grid's data source holds just the current page
            // from the coordinator, so the pager must not slice it again.
            DataPager.AllowOnDemandPaging = true;
            DataPager.AllowGridPaging = false;
            DataPager.DisplayMode =
                PageDisplayMode.FirstLastPreviousNextNumeric;
            DataPager.ShowNavigationTextBox = true;

            PagerSizeCombo.Text = DefaultPageSize.ToString();

            // In centralized mode the branch comes from the constructor's filter. Otherwise it
            // follows the application path: no path keeps Users, a path keeps Applications. The
            // title shows which branch is in use.
            if (SharedConfigOptions.AreLogsCentralized())
            {
                FilterCategoryTreeTopNodesOnTag(_centralizedLogTypeFilter);
            }
            else
            {
                if (string.IsNullOrWhiteSpace(_applicationFilePath))
                {
                    Text += " - [Users]";
                    FilterCategoryTreeTopNodesOnTag(AuditLogTypeFilter.Users);
                }
                else
                {
                    Text += $" - [{_applicationFilePath}]";
                    FilterCategoryTreeTopNodesOnTag(AuditLogTypeFilter.Applications);
                }
            }
        }

        /// <summary>
        /// Removes every top-level node whose Tag string differs from the filter's name, e.g. Users
        /// removes the "Applications" node. All keeps the tree unchanged.
        /// </summary>
        private void FilterCategoryTreeTopNodesOnTag(AuditLogTypeFilter tag)
        {
            if (tag == AuditLogTypeFilter.All)
            {
                return;
            }

            // Matches are collected first and removed afterwards, because removing nodes while
            // enumerating CategoryTree.Nodes would change the collection mid-loop.
            var nodesToRemove = new List<TreeNodeAdv>();

            foreach (TreeNodeAdv topNode in CategoryTree.Nodes)
            {
                if (topNode.Tag == null ||
                    topNode.Tag.ToString() != tag.ToString())
                {
                    nodesToRemove.Add(topNode);
                }
            }

            foreach (var nodeToRemove in nodesToRemove)
            {
                CategoryTree.Nodes.Remove(nodeToRemove);
            }
        }

        /// <summary>
        /// Connects the pager, sort and filter events to ReloadCurrentView. Each handler ignores
        /// events raised by the form's own updates. It then posts the reload with BeginInvoke so
        /// the control finishes handling its event before the grid is rebound.
        /// </summary>
        private void WireRuntimeEvents()
        {
            DataPager.PageIndexChanged += (sender, args) =>
            {
                if (_isInternalUpdate)
                {
                    return;
                }

                // Converts the zero-based index to a page number, e.g. index 2 becomes page 3.
                // Math.Max keeps the result at least 1; a null args keeps the current page.
                _currentPageNumber =
                    args != null ?
                        Math.Max(1, args.NewPageIndex + 1) :
                        _currentPageNumber;

                BeginInvoke(new Action(() =>
                {
                    // Checked again because an internal update may have started between posting
                    // and running the deferred call.
                    if (_isInternalUpdate)
                    {
                        return;
                    }

                    ReloadCurrentView();
                }));
            };

            DataGrid.SortColumnsChanged += (sender, args) =>
            {
                if (_isInternalUpdate)
                {
                    return;
                }

                // A new sort order makes the old page position meaningless, so the next load
                // starts again at page 1.
                _currentPageNumber = 1;

                BeginInvoke(new Action(() =>
                {
                    if (_isInternalUpdate)
                    {
                        return;
                    }

                    ReloadCurrentView(true);
                }));
            };

            DataGrid.FilterChanged += (sender, args) =>
            {
                if (_isInternalUpdate)
                {
                    return;
                }

                // Filtering changes the row set and page count, so loading restarts at page 1.
                _currentPageNumber = 1;

                BeginInvoke(new Action(() =>
                {
                    if (_isInternalUpdate)
                    {
                        return;
                    }

                    ReloadCurrentView(true);
                }));
            };
        }

        /// <summary>
        /// Switches the grid to a view. It resets paging to the defaults, clears filters, sorting
        /// and columns, and builds the view's columns and default sort under the internal-update
        /// flag so no handler reloads mid-setup. It then loads page 1. Views outside the four cases
        /// throw NotSupportedException after the flag has been reset.
        /// </summary>
        private void LoadGrid(AuditLogView view)
        {
            _currentView = view;
            _currentPageNumber = 1;
            _currentPageSize = DefaultPageSize;
            _lastNonAllPageSize = DefaultPageSize;
            _isAllPageSizeSelected = false;

            _isInternalUpdate = true;

            DataGrid.ClearFilters();
            DataGrid.ClearSorting();
            DataGrid.Columns.Clear();

            // Set under the flag so PagerSizeCombo_SelectedIndexChanged returns early instead of
            // reloading before the columns exist.
            PagerSizeCombo.SelectedItem = DefaultPageSize.ToString();
            PagerSizeCombo.Text = DefaultPageSize.ToString();

            try
            {
                switch (view)
                {
                    case AuditLogView.UsersChanges:
                        ConfigureUserChangesGrid();
                        break;

                    case AuditLogView.UsersLogins:
                        ConfigureUserLoginsGrid();
                        break;

                    case AuditLogView.ReportDocumentsChanges:
                        ConfigureReportDocumentChangesGrid();
                        break;

                    case AuditLogView.ReportDocumentsRuns:
                        ConfigureReportDocumentRunsGrid();
                        break;

                    default:
                        throw new NotSupportedException(
                            ResourceFormats.UnsupportedAuditLogView(view.ToString()));
                }
            }
            finally
            {
                _isInternalUpdate = false;
            }

            // Runs after the flag is cleared, so the sorts and filters it reads come from the
            // freshly configured grid.
            ReloadCurrentView(true);
        }

        /// <summary>
        /// Builds a request from the current view, page, page size and grid state, gets the result
        /// and binds it, then updates the header label and status. A NotSupportedException, raised
        /// for an unsupported sort or filter, only sets a status message. Any other failure is
        /// logged and reported in the status bar, and the previous rows stay bound.
        /// </summary>
        private void ReloadCurrentView(bool resetPagerIndexToFirstPage = false)
        {
            if (_currentView == null)
            {
                return;
            }

            try
            {
                // Shows "parent / node" from the tree; a node without a parent gives just " / "
                // followed by its text.
                LabelCurrentCategory.Text = $"{CategoryTree.SelectedNode?.Parent?.Text} / {CategoryTree.SelectedNode?.Text}";

                // Sort, filter and page-size changes pass true so the request always asks for page
                // 1, whatever page was shown before.
                var pageNumberToLoad =
                    resetPagerIndexToFirstPage ?
                        1 :
                        _currentPageNumber;

                var request = new AuditLogUiQueryRequest
                {
                    View = _currentView.Value,
                    PageNumber = pageNumberToLoad,
                    PageSize = _currentPageSize,
                    Sorts = _gridStateBuilder.BuildSorts(_currentView.Value, DataGrid),
                    Filters = _gridStateBuilder.BuildFilters(_currentView.Value, DataGrid),
                    ApplicationFilePath = _applicationFilePath
                };

                // Synchronous call: the UI thread waits until the page is returned.
                var result = _coordinator.Get(request);

                BindPageResult(result);

                LabelRecordCount.Text = ResourceFormats.ShowingNumberOfRecords(result.RowCount, result.TotalCount);
                SetStatus(ResourceFormats.LoadedNumberOfRecords(result.RowCount, result.TotalCount));
            }
            catch (NotSupportedException ex)
            {
                _logger.LogWarning(
                    "Unsupported audit logs grid operation: {0}",
                    ex.Message);

                SetStatus(Resources.UnsupportedSortFilter);
            }
            catch (Exception ex)
            {
                _logger.LogError(
                    ex,
                    "Failed loading audit logs for view {0}.",
                    _currentView.Value);

                SetStatus(Resources.FailedLoadingAuditLogs);
            }
        }

        /// <summary>
        /// Copies a result into the grid and pager under the internal-update flag, so setting
        /// SelectedPageIndex or the data source does not start another reload.
        /// </summary>
        private void BindPageResult(IAuditLogUiQueryResult result)
        {
            _isInternalUpdate = true;

            try
            {
                // Tracks the page the result reports, not the one requested, so later requests
                // continue from what is actually shown.
                _currentPageNumber = result.PageNumber;
                _lastTotalCount = result.TotalCount;

                DataGrid.DataSource = result.Rows;
                DataGrid.View.Refresh();
                DataGrid.Refresh();

                DataPager.PageSize = result.PageSize;
                // Page count from the total, e.g. 45 rows at 20 per page gives 3 pages.
                DataPager.PageCount = GetPageCount(
                    result.TotalCount,
                    result.PageSize);
                // Back to the pager's zero-based index, e.g. page 3 becomes index 2; Math.Max
                // keeps it from going below 0.
                DataPager.SelectedPageIndex = Math.Max(0, result.PageNumber - 1);
                DataPager.Refresh();
            }
            finally
            {
                _isInternalUpdate = false;
            }
        }

        /// <summary>
        /// Ceiling of total over page size, e.g. 41 rows at 20 gives 3. An empty result or a size
        /// below 1 still reports one page so the pager always has a page to show. The "all rows"
        /// size int.MaxValue yields 1 for any positive total.
        /// </summary>
        private static int GetPageCount(int totalCount, int pageSize)
        {
            if (pageSize < 1)
            {
                return 1;
            }

            if (totalCount <= 0)
            {
                return 1;
            }

            return (int)Math.Ceiling((double)totalCount / pageSize);
        }

        /// <summary>
        /// Writes to the status strip; does nothing before the label is created, and null becomes
        /// empty text.
        /// </summary>
        private void SetStatus(string message)
        {
            if (_statusLabel != null)
            {
                _statusLabel.Text = message ?? string.Empty;
            }
        }

        /// <summary>
        /// Each MappingName must match a property of the row objects the coordinator returns.
        /// GetExportColumns reuses these columns, so their order and headers also set the export
        /// layout. "g" formats with the current culture's short date and short time.
        /// </summary>
        private void ConfigureUserLoginsGrid()
        {
            DataGrid.Columns.Add(new GridDateTimeColumn
            {
                MappingName = "EventOccurredAt",
                HeaderText = Resources.HeaderOccurred,
                Format = "g"
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "TargetUserName",
                HeaderText = Resources.HeaderUserName
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "TargetUserId",
                HeaderText = Resources.HeaderUserId
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "AuthenticationType",
                HeaderText = Resources.HeaderAuthenticationType
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "Application",
                HeaderText = Resources.HeaderApplication
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "ApplicationPath",
                HeaderText = Resources.HeaderApplicationPath
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "ViewName",
                HeaderText = Resources.HeaderViewName
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "Successful",
                HeaderText = Resources.HeaderSuccessful
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "FailureReason",
                HeaderText = Resources.HeaderFailureReason
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "MachineName",
                HeaderText = Resources.HeaderMachine
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "Source",
                HeaderText = Resources.HeaderSource
            });

            DataGrid.Columns.Add(new GridDateTimeColumn
            {
                MappingName = "EntryCreatedAt",
                HeaderText = Resources.HeaderCreated,
                Format = "g"
            });

            // Cleared first so only the descending EventOccurredAt sort applies. It is added while
            // the internal-update flag is set, so SortColumnsChanged does not reload here.
            DataGrid.SortColumnDescriptions.Clear();

            DataGrid.SortColumnDescriptions.Add(new SortColumnDescription
            {
                ColumnName = "EventOccurredAt",
                SortDirection = ListSortDirection.Descending
            });
        }

        /// <summary>
        /// Column set for user change records, showing old and new values per field; same mapping
        /// and sort rules as the login grid.
        /// </summary>
        private void ConfigureUserChangesGrid()
        {
            DataGrid.Columns.Add(new GridDateTimeColumn
            {
                MappingName = "EventOccurredAt",
                HeaderText = Resources.HeaderOccurred,
                Format = "g"
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "ChangeType",
                HeaderText = Resources.HeaderChangeType
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "TargetUserName",
                HeaderText = Resources.HeaderUserName
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "TargetUserId",
                HeaderText = Resources.HeaderUserId
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "FieldName",
                HeaderText = Resources.HeaderFieldName
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "OldValue",
                HeaderText = Resources.HeaderOldValue
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "NewValue",
                HeaderText = Resources.HeaderNewValue
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "ChangeId",
                HeaderText = Resources.HeaderChangeId
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "ActorUserName",
                HeaderText = Resources.HeaderActorUserName
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "MachineName",
                HeaderText = Resources.HeaderMachine
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "Source",
                HeaderText = Resources.HeaderSource
            });

            DataGrid.Columns.Add(new GridDateTimeColumn
            {
                MappingName = "EntryCreatedAt",
                HeaderText = Resources.HeaderCreated,
                Format = "g"
            });

            // Default order is newest event first; BuildSorts reads it from the grid for the first
            // request.
            DataGrid.SortColumnDescriptions.Clear();

            DataGrid.SortColumnDescriptions.Add(new SortColumnDescription
            {
                ColumnName = "EventOccurredAt",
                SortDirection = ListSortDirection.Descending
            });
        }

        /// <summary>
        /// Column set for report document changes; MappingName values must match the row properties
        /// returned for this view.
        /// </summary>
        private void ConfigureReportDocumentChangesGrid()
        {
            DataGrid.Columns.Add(new GridDateTimeColumn
            {
                MappingName = "EventOccurredAt",
                HeaderText = Resources.HeaderOccurred,
                Format = "g"
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "SourceDocumentName",
                HeaderText = Resources.HeaderDocumentName
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "Application",
                HeaderText = Resources.HeaderApplication
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "ApplicationPath",
                HeaderText = Resources.HeaderApplicationPath
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "ChangeType",
                HeaderText = Resources.HeaderChangeType
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "DocumentEntity",
                HeaderText = Resources.HeaderDocumentPart
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "DocumentId",
                HeaderText = Resources.HeaderDocumentId
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "MachineName",
                HeaderText = Resources.HeaderMachine
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "Source",
                HeaderText = Resources.HeaderSource
            });

            DataGrid.Columns.Add(new GridDateTimeColumn
            {
                MappingName = "EntryCreatedAt",
                HeaderText = Resources.HeaderCreated,
                Format = "g"
            });

            // Replaces any prior sort with newest-first by EventOccurredAt.
            DataGrid.SortColumnDescriptions.Clear();

            DataGrid.SortColumnDescriptions.Add(new SortColumnDescription
            {
                ColumnName = "EventOccurredAt",
                SortDirection = ListSortDirection.Descending
            });
        }

        /// <summary>
        /// Column set for report document runs, including output path and file hash; same mapping
        /// and sort rules as the other views.
        /// </summary>
        private void ConfigureReportDocumentRunsGrid()
        {
            DataGrid.Columns.Add(new GridDateTimeColumn
            {
                MappingName = "EventOccurredAt",
                HeaderText = Resources.HeaderOccurred,
                Format = "g"
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "RunId",
                HeaderText = Resources.HeaderRunId
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "SourceDocumentName",
                HeaderText = Resources.HeaderDocumentName
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "Application",
                HeaderText = Resources.HeaderApplication
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "ApplicationPath",
                HeaderText = Resources.HeaderApplicationPath
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "ViewName",
                HeaderText = Resources.HeaderViewName
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "DocumentId",
                HeaderText = Resources.HeaderDocumentId
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "SourceTemplatePath",
                HeaderText = Resources.HeaderDocumentTemplatePath
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "OutputDocumentPath",
                HeaderText = Resources.HeaderDocumentOutputPath
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "OutputDocumentFileHash",
                HeaderText = Resources.HeaderDocumentFileHash
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "MachineName",
                HeaderText = Resources.HeaderMachine
            });

            DataGrid.Columns.Add(new GridTextColumn
            {
                MappingName = "Source",
                HeaderText = Resources.HeaderSource
            });

            DataGrid.Columns.Add(new GridDateTimeColumn
            {
                MappingName = "EntryCreatedAt",
                HeaderText = Resources.HeaderCreated,
                Format = "g"
            });

            // Replaces any prior sort with newest-first by EventOccurredAt.
            DataGrid.SortColumnDescriptions.Clear();

            DataGrid.SortColumnDescriptions.Add(new SortColumnDescription
            {
                ColumnName = "EventOccurredAt",
                SortDirection = ListSortDirection.Descending
            });
        }

        /// <summary>
        /// Maps the selected node's Tag, such as "UsersLogins" from the designer, to an
        /// AuditLogView and loads it. A null Tag or an unparsable one only updates the status, and
        /// the grid keeps its previous view.
        /// </summary>
        private void CategoryTree_AfterSelect(object? sender, EventArgs e)
        {
            var viewCode = CategoryTree.SelectedNode?.Tag as string;

            if (viewCode == null)
            {
                SetStatus(Resources.NoAuditLogCategorySelected);
                return;
            }

            if (!Enum.TryParse<AuditLogView>(viewCode, out var view))
            {
                _logger.LogWarning(
                    "Unknown audit log view code: {0}",
                    viewCode);

                SetStatus(
                    ResourceFormats.UnsupportedAuditLogView(viewCode));

                return;
            }

            LoadGrid(view);
        }

        /// <summary>
        /// Applies a new page size and reloads from page 1. The last combo entry means "all rows"
        /// and may need confirmation. Any other entry must parse as an integer, or the change is
        /// ignored.
        /// </summary>
        private void PagerSizeCombo_SelectedIndexChanged(object? sender, EventArgs e)
        {
            if (_isInternalUpdate)
            {
                return;
            }

            var selectedText =
                PagerSizeCombo.SelectedItem?.ToString() ??
                PagerSizeCombo.Text;

            if (IsAllPageSizeSelection())
            {
                // Example: with 350 records known from the last load, a No answer restores the
                // previous selection and loads nothing. With 80 records no question is asked.
                if (_lastTotalCount > AllPageSizeWarningThreshold)
                {
                    var result = MessageBox.Show(
                        this,
                        ResourceFormats.LoadingAllRecordsMayTakeTime(_lastTotalCount),
                        Resources.LoadingAllRecords,
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Warning);

                    if (result != DialogResult.Yes)
                    {
                        RestorePageSizeSelection();
                        SetStatus(Resources.LoadingAllRecordsWasCanceled);
                        return;
                    }
                }

                _isAllPageSizeSelected = true;
                // int.MaxValue makes one page hold every row, and GetPageCount then reports a
                // single page.
                _currentPageSize = int.MaxValue;
                _currentPageNumber = 1;

                ReloadCurrentView(true);
                return;
            }

            if (!int.TryParse(selectedText, out var pageSize))
            {
                return;
            }

            _isAllPageSizeSelected = false;
            // Remembered so a later declined "all rows" choice can restore this size.
            _lastNonAllPageSize = pageSize;
            _currentPageSize = pageSize;
            _currentPageNumber = 1;

            ReloadCurrentView(true);
        }

        /// <summary>
        /// The combo's last item is the "all rows" choice, located by position rather than by text.
        /// </summary>
        private bool IsAllPageSizeSelection()
        {
            return
                PagerSizeCombo.Items.Count > 0 &&
                PagerSizeCombo.SelectedIndex ==
                PagerSizeCombo.Items.Count - 1;
        }

        /// <summary>
        /// Puts the combo back to its previous state under the internal-update flag, so the change
        /// does not reenter the handler and ask again.
        /// </summary>
        private void RestorePageSizeSelection()
        {
            _isInternalUpdate = true;

            try
            {
                // If "all rows" was already active before the declined choice, the last entry
                // stays selected; otherwise the last numeric size is shown again.
                if (_isAllPageSizeSelected &&
                    PagerSizeCombo.Items.Count > 0)
                {
                    PagerSizeCombo.SelectedIndex =
                        PagerSizeCombo.Items.Count - 1;
                }
                else
                {
                    var selectedText =
                        _lastNonAllPageSize.ToString();

                    PagerSizeCombo.SelectedItem = selectedText;
                    PagerSizeCombo.Text = selectedText;
                }
            }
            finally
            {
                _isInternalUpdate = false;
            }
        }

        private void RefreshButton_Click(object? sender, EventArgs e)
        {
            ReloadCurrentView();
        }

        private void ExportButton_Click(object? sender, EventArgs e)
        {
            // Opens the format menu directly below the button.
            ExportButtonMenu.Show(
                ExportButton,
                0,
                ExportButton.Height);
        }

        private void ExportToCSVMenuItem_Click(object? sender, EventArgs e)
        {
            ExportCurrentView(ExportFormat.Csv);
        }

        private void ExportToExcelMenuItem_Click(object? sender, EventArgs e)
        {
            ExportCurrentView(ExportFormat.Excel);
        }

        /// <summary>
        /// Exports the rows currently bound to the grid. If the grid holds fewer rows than the last
        /// total, asks first: Yes loads everything and exports it, No exports only the loaded rows,
        /// Cancel stops. No is the default button. Example: 20 rows shown of 350 prompts; 15 of 15
        /// exports without asking.
        /// </summary>
        private void ExportCurrentView(ExportFormat format)
        {
            var rows = GetRowsFromCurrentDataSource();
            var loadedRowCount = rows.Count;

            if (!AreAllRowsLoaded(loadedRowCount))
            {
                var result = MessageBox.Show(
                    this,
                    ResourceFormats.ExportAllRecordsMayTakeTime(_lastTotalCount, loadedRowCount),
                    Resources.ExportAuditLogs,
                    MessageBoxButtons.YesNoCancel,
                    MessageBoxIcon.Warning,
                    MessageBoxDefaultButton.Button2);

                if (result == DialogResult.Cancel)
                {
                    SetStatus(Resources.ExportCanceled);
                    return;
                }

                if (result == DialogResult.Yes)
                {
                    ExportAllRowsToFile(format);
                    return;
                }
            }

            ExportLoadedRowsToFile(format, rows);
        }

        /// <summary>
        /// Asks for the file first, so cancelling does not trigger a full load. It then switches to
        /// "all rows", reloads synchronously and exports. Afterwards the grid stays in "all rows"
        /// mode.
        /// </summary>
        private void ExportAllRowsToFile(ExportFormat format)
        {
            var exportPath = PromptForExportPath(format);

            if (string.IsNullOrWhiteSpace(exportPath))
            {
                SetStatus(Resources.ExportCanceled);
                return;
            }

            try
            {
                SetStatus(Resources.LoadingAllRecordsForExport);

                _isAllPageSizeSelected = true;
                _currentPageSize = int.MaxValue;
                _currentPageNumber = 1;
                // Moves the combo to its "all rows" entry without the handler's confirmation, so
                // the combo matches the state just set.
                SelectAllPageSizeWithoutReload();
                ReloadCurrentView(true);

                var rows = GetRowsFromCurrentDataSource();

                // ReloadCurrentView only sets a status on failure and does not throw, so a short
                // row count is how a failed full load is detected here.
                if (!AreAllRowsLoaded(rows.Count))
                {
                    _logger.LogWarning(
                        "Export all audit logs canceled because only {0} of {1} rows were loaded.",
                        rows.Count,
                        _lastTotalCount);

                    SetStatus(Resources.FailedLoadingAuditLogs);
                    return;
                }

                ExportRows(format, exportPath, rows);
            }
            catch (Exception ex)
            {
                _logger.LogError(
                    ex,
                    "Failed exporting all audit log rows to {0}.",
                    exportPath);

                SetStatus(Resources.FailedExportingAuditLogs);
            }
        }

        /// <summary>
        /// Exports the given rows as they are, after asking for a target file; exporter failures
        /// are logged and shown in the status bar.
        /// </summary>
        private void ExportLoadedRowsToFile(
            ExportFormat format,
            IReadOnlyList<object> rows)
        {
            var exportPath = PromptForExportPath(format);

            if (string.IsNullOrWhiteSpace(exportPath))
            {
                SetStatus(Resources.ExportCanceled);
                return;
            }

            try
            {
                ExportRows(format, exportPath, rows);
            }
            catch (Exception ex)
            {
                _logger.LogError(
                    ex,
                    "Failed exporting loaded audit log rows to {0}.",
                    exportPath);

                SetStatus(Resources.FailedExportingAuditLogs);
            }
        }

        /// <summary>
        /// Writes the rows with the grid's columns in the chosen format, then reports the row count
        /// and path in the status bar and a dialog. An exception from an exporter skips both
        /// messages and reaches the caller's catch.
        /// </summary>
        private void ExportRows(
            ExportFormat format,
            string exportPath,
            IReadOnlyList<object> rows)
        {
            var columns = GetExportColumns();

            switch (format)
            {
                case ExportFormat.Csv:
                    CsvExporter.Export(
                        exportPath,
                        rows,
                        columns);
                    break;

                case ExportFormat.Excel:
                    ExcelExporter.Export(
                        exportPath,
                        rows,
                        columns);
                    break;

                default:
                    throw new NotSupportedException(format.ToString());
            }

            SetStatus(ResourceFormats.ExportCompleted(rows.Count, exportPath));

            MessageBox.Show(
                this,
                ResourceFormats.ExportCompletedDialog(exportPath),
                Resources.ExportAuditLogs,
                MessageBoxButtons.OK,
                MessageBoxIcon.Information);
        }

        /// <summary>
        /// One export column per grid column with a mapping name, in grid order. An empty header
        /// falls back to the mapping name.
        /// </summary>
        private IReadOnlyList<ExportColumnDefinition> GetExportColumns()
        {
            return DataGrid.Columns
                .Cast<GridColumn>()
                .Where(column =>
                    !string.IsNullOrWhiteSpace(column.MappingName))
                .Select(column =>
                    new ExportColumnDefinition(
                        string.IsNullOrWhiteSpace(column.HeaderText) ?
                            column.MappingName :
                            column.HeaderText,
                        column.MappingName))
                .ToList();
        }

        /// <summary>
        /// Returns the chosen path, or null when the dialog is cancelled. The default name already
        /// carries the format's extension, and OverwritePrompt asks before an existing file is
        /// replaced.
        /// </summary>
        private string? PromptForExportPath(ExportFormat format)
        {
            using var saveFileDialog = new SaveFileDialog();

            saveFileDialog.Title = Resources.ExportAuditLogs;
            saveFileDialog.Filter =
                format == ExportFormat.Csv ?
                    Resources.ExportCsvFileFilter :
                    Resources.ExportExcelFileFilter;
            saveFileDialog.DefaultExt =
                format == ExportFormat.Csv ? "csv" : "xlsx";
            var extension = format == ExportFormat.Csv ? ".csv" : ".xlsx";
            saveFileDialog.FileName =
                $"{BuildExportDefaultFileNameBase()}{extension}";
            saveFileDialog.AddExtension = true;
            saveFileDialog.OverwritePrompt = true;

            return
                saveFileDialog.ShowDialog(this) == DialogResult.OK ?
                    saveFileDialog.FileName :
                    null;
        }

        /// <summary>
        /// Selects the last combo entry under the internal-update flag so the handler neither
        /// prompts nor reloads; the caller does the reload. An empty combo is left alone.
        /// </summary>
        private void SelectAllPageSizeWithoutReload()
        {
            if (PagerSizeCombo.Items.Count < 1)
            {
                return;
            }

            _isInternalUpdate = true;

            try
            {
                PagerSizeCombo.SelectedIndex = PagerSizeCombo.Items.Count - 1;
            }
            finally
            {
                _isInternalUpdate = false;
            }
        }

        /// <summary>
        /// Builds "auditlog_parent_category_timestamp" from the selected tree nodes and the local
        /// time as yyyyMMddHHmmss. Invariant culture keeps the digits the same in every locale.
        /// </summary>
        private string BuildExportDefaultFileNameBase()
        {
            var parentCategory = GetExportParentCategoryToken();
            var category = GetExportCategoryToken();
            var timestamp = DateTime.Now.ToString(
                "yyyyMMddHHmmss",
                CultureInfo.InvariantCulture);

            return $"auditlog_{parentCategory}_{category}_{timestamp}";
        }

        /// <summary>
        /// Uses the selected node's parent text; with no selection or no parent the token becomes
        /// "all".
        /// </summary>
        private string GetExportParentCategoryToken()
        {
            return SanitizeExportFileNameToken(
                CategoryTree.SelectedNode?.Parent?.Text,
                "all");
        }

        /// <summary>
        /// Falls back to the current view's enum name when the node has no text, and to "all" when
        /// neither is available.
        /// </summary>
        private string GetExportCategoryToken()
        {
            var category = CategoryTree.SelectedNode?.Text;

            if (string.IsNullOrWhiteSpace(category) && _currentView != null)
            {
                category = _currentView.Value.ToString();
            }

            return SanitizeExportFileNameToken(category, "all");
        }

        /// <summary>
        /// Drops all whitespace, then every character the platform forbids in file names. Example:
        /// "Report: Runs" becomes "Report:Runs" and then "ReportRuns" on Windows, where ':' is
        /// invalid. An empty result returns the fallback.
        /// </summary>
        private static string SanitizeExportFileNameToken(
            string? value,
            string fallback)
        {
            var withoutWhitespace = new string(
                (value ?? string.Empty)
                    .Where(character => !char.IsWhiteSpace(character))
                    .ToArray());

            var invalidFileNameCharacters = Path.GetInvalidFileNameChars();
            var sanitized = new string(
                withoutWhitespace
                    .Where(character =>
                        !invalidFileNameCharacters.Contains(character))
                    .ToArray());

            return
                string.IsNullOrWhiteSpace(sanitized) ?
                    fallback :
                    sanitized;
        }

        /// <summary>
        /// True when the loaded count reaches the last total, so 0 of 0 also counts as complete.
        /// </summary>
        private bool AreAllRowsLoaded(int loadedRowCount)
        {
            return loadedRowCount >= _lastTotalCount;
        }

        /// <summary>
        /// Copies the grid's data source into a list, skipping null items. A source that is not
        /// enumerable, including null, gives an empty list. Only the rows of the loaded page are
        /// included.
        /// </summary>
        private IReadOnlyList<object> GetRowsFromCurrentDataSource()
        {
            var rows = new List<object>();

            if (!(DataGrid.DataSource is IEnumerable enumerable))
            {
                return rows;
            }

            foreach (var item in enumerable)
            {
                if (item != null)
                {
                    rows.Add(item);
                }
            }

            return rows;
        }

        private void AuditLogsViewer_Load(object? sender, EventArgs e)
        {
            // Selects the first child of the first remaining top node, which runs BeforeSelect and
            // then AfterSelect, and so loads that view's grid.
            CategoryTree.SelectedNode = CategoryTree.Nodes[0].Nodes[0];

            // Not awaited: the form finishes loading while the migration runs, and its result
            // handling comes back on the UI thread.
            EnsureDataIsMigratedFromUserHistoriesAsync();
        }

        /// <summary>
        /// Keeps parent nodes from being selected. Choosing one cancels the selection, expands it
        /// and selects its first child instead, e.g. clicking "Users" selects its first child node.
        /// Leaf nodes pass through unchanged.
        /// </summary>
        private void CategoryTree_BeforeSelect(object? sender, TreeViewAdvCancelableSelectionEventArgs args)
        {
            if (_redirectingNodeSelection)
            {
                return;
            }

            if (args.SelectedNodes.Count < 1)
            {
                return;
            }

            var selected = args.SelectedNodes[0];

            if (selected != null && selected.Nodes.Count > 0)
            {
                args.Cancel = true;

                // The assignment below raises BeforeSelect again; the flag makes that nested call
                // return at once, and finally clears it even if the selection throws.
                _redirectingNodeSelection = true;

                try
                {
                    selected.Expanded = true;
                    CategoryTree.SelectedNode = selected.Nodes[0];
                }
                finally
                {
                    _redirectingNodeSelection = false;
                }
            }
        }
    }
}
