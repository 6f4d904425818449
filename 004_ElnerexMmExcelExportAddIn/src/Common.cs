namespace Elnerex.MmExcelExportAddIn
{
    using System;
    using Interop = Elnerex.MindManager.Interop;

    /// <summary>
    /// Options that can be locked.
    /// </summary>
    [Flags]
    internal enum LockableOptions
    {
        /// <summary>
        /// Placeholder option for specifying no options at all.
        /// </summary>
        None = 0,

        /// <summary>
        /// Specifies the lockable option for headers.
        /// </summary>
        Header = 0x0001,

        /// <summary>
        /// Specifies the lockable option for task info.
        /// </summary>
        TaskInfo = 0x0002,

        /// <summary>
        /// Specifies the lockable option for floating topics.
        /// </summary>
        FloatingTopics = 0x0004,

        /// <summary>
        /// Specifies the lockable option for custom properties.
        /// </summary>
        CustomProperties = 0x0008
    }

    /// <summary>
    /// Defines the types of layouts.
    /// </summary>
    internal enum LayoutType
    {
        /// <summary>
        /// Numbering starts at 1, so a default zero LayoutType matches no named layout; the next
        /// two take 2 and 3.
        /// </summary>
        OutlinedLayout = 1,  // Outlined layout
        TableLayout,         // Table layout
        PivotLayout          // Pivot layout
    }

    /// <summary>
    /// A callback to be made when a node is added.
    /// </summary>
    /// <typeparam name="S">A source object type.</typeparam>
    /// <typeparam name="T">A data object type.</typeparam>
    /// <param name="node">The node added.</param>
    /// <returns>True if all nodes are to be added to the tree; false to stop before adding all nodes.</returns>
    internal delegate bool NodeAddedCallback<S, T>(TreeNode<S, T> node) where S: class where T: class;

    /// <summary>
    /// A delegate for getting the data from a source object.
    /// </summary>
    /// <typeparam name="S">The source object type.  Must be a class.</typeparam>
    /// <typeparam name="T">The generic data object type.  Must be a class.</typeparam>
    /// <param name="source">The source object.</param>
    /// <returns>The object from the source object.</returns>
    internal delegate T GetDataDelegate<S, T>(S source) where S : class where T : class;

    /// <summary>
    /// Defines a delegate to process node data.
    /// </summary>
    /// <typeparam name="T">The type of data.</typeparam>
    /// <param name="data">The data.</param>
    /// <param name="row">The row associated with the current data object.</param>
    /// <param name="column">The column associated with the current data object.</param>
    /// <param name="rowCount">The number of rows in the data object.</param>
    /// <returns>True if data processing should continue; false to stop.</returns>
    internal delegate bool ProcessNodeDataDelegate<T>(T data, int row, int column, int rowCount);

}  // end namespace
