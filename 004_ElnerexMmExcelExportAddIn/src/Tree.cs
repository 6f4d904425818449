namespace Elnerex.MmExcelExportAddIn
{
   using System;
   using System.Collections.Generic;
   using System.ComponentModel;

   /// <summary>
   /// A node of a <see cref="Tree{S,T}"/>: the data of one source object and its place in the
   /// output grid.
   /// </summary>
   /// <typeparam name="S">The source object type.</typeparam>
   /// <typeparam name="T">The data object type.</typeparam>
   internal class TreeNode<S, T> where S : class where T : class
   {
      /// <summary>
      /// constructor
      /// </summary>
      /// <param name="data">data of the node</param>
      /// <param name="level">level of the node; the top level is 0</param>
      public TreeNode(T data, int level)
      {
         Data = data;
         Level = level;
         Children = new List<TreeNode<S, T>>();
      }

      /// <summary>
      /// gets the node's data.
      /// </summary>
      public T Data { get; private set; }

      /// <summary>
      /// gets the node's level, which is its column.
      /// </summary>
      public int Level { get; private set; }

      /// <summary>
      /// gets the child nodes.
      /// </summary>
      public List<TreeNode<S, T>> Children { get; private set; }

      /// <summary>
      /// gets or sets the first row of the node.
      /// </summary>
      public int Row { get; set; }

      /// <summary>
      /// gets or sets the number of rows the node spans.
      /// </summary>
      public int RowCount { get; set; }
   }

   /// <summary>
   /// A tree of data objects built from a hierarchy of source objects, laid out in rows and
   /// columns: outlined, a row for each node; otherwise a row for each leaf, each node starting
   /// on the row of its first leaf and spanning the rows of all its leaves.
   /// </summary>
   /// <typeparam name="S">The source object type.</typeparam>
   /// <typeparam name="T">The data object type.</typeparam>
   internal class Tree<S, T> where S : class where T : class
   {
      /// <summary>
      /// constructor
      /// </summary>
      /// <param name="capacity">expected number of nodes, for the progress</param>
      /// <param name="outlined">true for a row for each node</param>
      public Tree(int capacity, bool outlined)
      {
         _capacity = Math.Max(1, capacity);
         _outlined = outlined;
      }

      /// <summary>
      /// gets or sets the background worker that gets the progress and may cancel.
      /// </summary>
      public BackgroundWorker BackgroundWorker { get; set; }

      /// <summary>
      /// gets the number of rows.
      /// </summary>
      public int RowCount { get; private set; }

      /// <summary>
      /// gets the number of columns: the number of levels.
      /// </summary>
      public int ColumnCount { get; private set; }

      /// <summary>
      /// Sets the delegates the tree is built with.
      /// </summary>
      /// <param name="getChildren">gets the children of a source object; of null, the top level</param>
      /// <param name="getData">gets the data of a source object</param>
      /// <param name="onDataAdded">called with each data added; false stops building</param>
      public void SetDelegates(GetDataDelegate<S, List<S>> getChildren, GetDataDelegate<S, T> getData, Func<T, bool> onDataAdded)
      {
         _getChildren = getChildren;
         _getData = getData;
         _onDataAdded = onDataAdded;
      }

      /// <summary>
      /// Builds the tree and lays it out.
      /// </summary>
      /// <param name="root">the root source object; null makes the children of null the top level</param>
      /// <returns>false if building was stopped or cancelled</returns>
      public bool BuildTree(S root)
      {
         List<S> topLevel = root == null ? _getChildren(null) : new List<S> { root };
         foreach (S source in topLevel)
         {
            TreeNode<S, T> node = AddNode(source, 0);
            if (node == null)
            {
               return false;
            }
            _topNodes.Add(node);
         }

         foreach (TreeNode<S, T> node in _topNodes)
         {
            Place(node);
         }
         return true;
      }

      /// <summary>
      /// Calls back with each node's data and place, parents before their children.
      /// </summary>
      /// <param name="process">callback</param>
      /// <returns>false if the callback stopped or the work was cancelled</returns>
      public bool Traverse(ProcessNodeDataDelegate<T> process)
      {
         foreach (TreeNode<S, T> node in _topNodes)
         {
            if (!Traverse(node, process))
            {
               return false;
            }
         }
         return true;
      }

      private bool Traverse(TreeNode<S, T> node, ProcessNodeDataDelegate<T> process)
      {
         if (IsCancelled || !process(node.Data, node.Row, node.Level, node.RowCount))
         {
            return false;
         }
         foreach (TreeNode<S, T> child in node.Children)
         {
            if (!Traverse(child, process))
            {
               return false;
            }
         }
         return true;
      }

      private TreeNode<S, T> AddNode(S source, int level)
      {
         if (IsCancelled)
         {
            return null;
         }
         TreeNode<S, T> node = new TreeNode<S, T>(_getData(source), level);
         if (!_onDataAdded(node.Data))
         {
            return null;
         }
         ReportProgress(++_nodeCount * 100 / _capacity);

         foreach (S child in _getChildren(source))
         {
            TreeNode<S, T> childNode = AddNode(child, level + 1);
            if (childNode == null)
            {
               return null;
            }
            node.Children.Add(childNode);
         }
         return node;
      }

      private void Place(TreeNode<S, T> node)
      {
         ColumnCount = Math.Max(ColumnCount, node.Level + 1);
         node.Row = RowCount;
         if (_outlined || node.Children.Count == 0)
         {
            RowCount++;
         }
         foreach (TreeNode<S, T> child in node.Children)
         {
            Place(child);
         }
         node.RowCount = _outlined ? 1 : RowCount - node.Row;
      }

      private void ReportProgress(int percent)
      {
         percent = Math.Min(100, percent);
         if (BackgroundWorker != null && percent != _percent)
         {
            _percent = percent;
            BackgroundWorker.ReportProgress(percent);
         }
      }

      private bool IsCancelled
      {
         get { return BackgroundWorker != null && BackgroundWorker.CancellationPending; }
      }

      private readonly int _capacity;
      private readonly bool _outlined;
      private readonly List<TreeNode<S, T>> _topNodes = new List<TreeNode<S, T>>();
      private GetDataDelegate<S, List<S>> _getChildren;
      private GetDataDelegate<S, T> _getData;
      private Func<T, bool> _onDataAdded;
      private int _nodeCount;
      private int _percent = -1;
   }
}
