/*
 * Implements tree-list batch editing on top of BatchEditHelper. Client insert entries are loaded
 * into a tree of TreeListNodeInfo, validated, and then written parent-first through the tree
 * list's data helper. Parent-first order lets a node whose parent is also new find that parent's
 * key: InsertRecord resolves the child's parent key through InsertedNodesKeyHash, and
 * SetInsertedNodeKeyValue fills that map while a Begin/EndInsertNode window is open. For the
 * BatchUpdate event, the same node tree orders insert values into a hierarchy and drops those of
 * rejected nodes.
 */
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Web.UI.WebControls;
using DevExpress.Data;
using DevExpress.Web.Data;
using DevExpress.Web.Internal;
using DevExpress.Data.Utils;

namespace DevExpress.Web.ASPxTreeList.Internal {
	public class TreeListBatchEditHelper : BatchEditHelper {
		/// <summary>
		/// A sentinel distinct from null: null means the root is the parent, while this object
		/// means the client parent key could not be resolved.
		/// </summary>
		internal static readonly object EmptyParentNodeKey = new object();
		public const string ParentRecordKeyName = "DX_ParentRecordKey_DX";
		public const string ClientRecordKeyName = "DX_RecordKey_DX";
		/// <summary>
		/// Prefix of client-generated keys for nodes created on the client that have no data-source
		/// key yet.
		/// </summary>
		const string DXClientGuidKey = "DXGUID";
		/// <summary>
		/// Both of these are set only between BeginInsertNode and EndInsertNode.
		/// </summary>
		bool nodeInsertProcessing;
		string insertingNodeKey;

		public TreeListBatchEditHelper(IBatchEditHelperOwner owner)
			: base(owner) {
			InsertedNodesKeyHash = new Dictionary<string, object>();
			ClientInsertNodeState = new List<TreeListNodeInfo>();
		}
		public ASPxTreeList TreeList { get { return Control as ASPxTreeList; } }
		/// <summary>
		/// Holds the root-level inserted nodes with their new children nested under them; it is
		/// rebuilt on each LoadClientState.
		/// </summary>
		protected internal List<TreeListNodeInfo> ClientInsertNodeState { get; set; }
		protected new TreeListDataHelper DataHelper { get { return TreeList.TreeDataHelper; } }
		protected internal new TreeListRenderHelper RenderHelper { get { return TreeList.RenderHelper; } }
		/// <summary>
		/// Maps GUID-prefixed client keys to the key values passed to SetInsertedNodeKeyValue;
		/// entries are never removed, so children inserted later in the batch can still resolve
		/// them.
		/// </summary>
		protected Dictionary<string, object> InsertedNodesKeyHash { get; private set; }

		public override void LoadClientState(Hashtable state) {
			base.LoadClientState(state);
			// Clearing first keeps nodes from an earlier load from being appended twice.
			ClientInsertNodeState.Clear();
			LoadInsertNodesState(ClientInsertState, ClientInsertNodeState);
		}
		protected override void OnBatchUpdate(ASPxDataBatchUpdateEventArgs args) {
			ASPxTreeListBatchUpdateEventArgs e = CreateBatchUpdateArgs(args);
			TreeList.RaiseBatchUpdate(e);
			args.Handled = e.Handled;
		}
		protected virtual ASPxTreeListBatchUpdateEventArgs CreateBatchUpdateArgs(ASPxDataBatchUpdateEventArgs source) {
			ASPxTreeListBatchUpdateEventArgs target = new ASPxTreeListBatchUpdateEventArgs();
			target.UpdateValues.AddRange(source.UpdateValues);
			target.DeleteValues.AddRange(source.DeleteValues);
			// Only values of accepted nodes reached through accepted ancestors survive, in
			// parent-first order. For example, if a new parent fails validation, its valid new
			// child's values are dropped as well.
			List<ASPxDataInsertValues> validNodeValues = new List<ASPxDataInsertValues>();
			PopulateInsertNodeInfo(ClientInsertNodeState, target.InsertNodes, source.InsertValues, validNodeValues);
			source.InsertValues.Clear();
			source.InsertValues.AddRange(validNodeValues);
			return target;
		}
		protected void PopulateInsertNodeInfo(List<TreeListNodeInfo> source, List<ASPxTreeListInsertNodeInfo> target, List<ASPxDataInsertValues> values, List<ASPxDataInsertValues> validNodeValues) {
			foreach (TreeListNodeInfo clientNodeInfo in source) {
				// A node with no validation entry counts as invalid.
				bool nodeIsValid = InsertRecordValidationState.ContainsKey(clientNodeInfo.NodeKey) && InsertRecordValidationState[clientNodeInfo.NodeKey];
				// Matching uses the string form of RecordKey, and the first match wins.
				ASPxDataInsertValues ivalues = values.FirstOrDefault(v => v.RecordKey.ToString() == clientNodeInfo.NodeKey);
				if (nodeIsValid && ivalues != null) {
					ASPxTreeListInsertNodeInfo nodeInfo = new ASPxTreeListInsertNodeInfo(ivalues);
					target.Add(nodeInfo);
					validNodeValues.Add(ivalues);
					// Children are visited only under an accepted node.
					PopulateInsertNodeInfo(clientNodeInfo.ChildNodes, nodeInfo.ChildNodes, values, validNodeValues);
				}
			}
		}
		protected override void InsertRecords() {
			if (AllowInsert) {
				InsertTreeListNodes(ClientInsertNodeState);
			}
		}
		protected virtual void InsertTreeListNodes(List<TreeListNodeInfo> nodes) {
			foreach (TreeListNodeInfo clientNodeInfo in nodes) {
				bool isValid = InsertRecordValidationState.ContainsKey(clientNodeInfo.NodeKey) && InsertRecordValidationState[clientNodeInfo.NodeKey];
				if (isValid) {
					// Children are inserted only after their parent's insert, so any key recorded
					// for the parent is already in InsertedNodesKeyHash when a child resolves its
					// parent key.
					SafeExecuteAction(InsertRecord, clientNodeInfo.NodeKey);
					InsertedRecordKeys.Add(clientNodeInfo.NodeKey);
					InsertTreeListNodes(clientNodeInfo.ChildNodes);
				}
			}
		}
		protected override void InsertRecord(object key) {
			ASPxDataInsertingEventArgs insertArgs = new ASPxDataInsertingEventArgs(CreateDataInsertValues(key));
			// This resolves the parent key and strips client-only fields before the insert window
			// opens.
			CheckEditDictionary(insertArgs.NewValues, GetDataSourceParametersMode.Insert);
			BeginInsertNode(key as string);
			DataHelper.InsertNodeDataCore(insertArgs);
			// After CheckEditDictionary, NewValues holds the resolved parent key under
			// ParentFieldName; for root inserts it is null.
			object parentKey = insertArgs.NewValues.Contains(TreeList.ParentFieldName) ? insertArgs.NewValues[TreeList.ParentFieldName] : null;
			EndInsertNode(parentKey);
		}
		public void SetInsertedNodeKeyValue(object value) {
			if (nodeInsertProcessing && !string.IsNullOrEmpty(insertingNodeKey)) {
				// String values go through key conversion; other values are stored as given.
				object convertedValue = value is string ? DataHelper.ConvertKeyValue((string)value) : value;
				InsertedNodesKeyHash[insertingNodeKey] = convertedValue;
			}
		}
		protected void BeginInsertNode(string nodeKey) {
			nodeInsertProcessing = true;
			insertingNodeKey = nodeKey;
		}
		protected void EndInsertNode(object parentKey) {
			nodeInsertProcessing = false;
			insertingNodeKey = null;
			// A root insert (null parent) skips the expand call.
			if (parentKey != null)
				DataHelper.SetNodeExpanded(this.GetNodeKey(parentKey), true);
		}
		protected virtual object GetInsertedNodeParentNodeKeyValue(OrderedDictionary orderedDictionary) {
			object parentKey = EmptyParentNodeKey;
			// Requires a parent-key entry; with none, the indexer returns null and ToString
			// throws.
			string clientParentKey = orderedDictionary[ParentRecordKeyName].ToString();
			if (clientParentKey == TreeListRenderHelper.RootNodeClientKey)
				return null;
			// A GUID-prefixed parent was inserted in this same batch; it resolves only if a key
			// was recorded for it, otherwise the sentinel remains and the exception below is
			// thrown.
			if (clientParentKey.StartsWith(DXClientGuidKey)) {
				if (InsertedNodesKeyHash.ContainsKey(clientParentKey))
					parentKey = InsertedNodesKeyHash[clientParentKey];
			} else {
				parentKey = DataHelper.ConvertKeyValue(clientParentKey);
			}
			if (parentKey == EmptyParentNodeKey)
				throw new System.ArgumentException(
					"The parent node key is undefined. Use the approach described at http://help.example/#AspNet/CustomDocument120226 to specify the key value for a newly inserted parent node.");
			return parentKey;
		}
		protected override void UpdateRecord(object key) {
			// Old values are read from the current node, and new values come from the client.
			ASPxDataUpdatingEventArgs updateArgs = new ASPxDataUpdatingEventArgs(CreateDataUpdateValues(key, null));
			CheckEditDictionary(updateArgs.OldValues, GetDataSourceParametersMode.Update);
			CheckEditDictionary(updateArgs.NewValues, GetDataSourceParametersMode.Update);
			DataHelper.UpdateNodeDataCore(updateArgs);
		}
		protected override void DeleteRecord(ASPxDataDeleteValues deleteRowValues) {
			// Node lookup and deletion take the prepared string form of the key.
			string nodeKey = GetNodeKey(deleteRowValues.RecordKey);
			TreeList.DeleteNodeInternal(nodeKey);
		}
		protected override ASPxDataInsertValues CreateDataInsertValues(object key) {
			ASPxDataInsertValues insertValues = new ASPxDataInsertValues(key);
			// Passing null for oldValues marks the record as new in FillEditDictionaries.
			FillEditDictionaries(null, insertValues.NewValues, null, key);
			return insertValues;
		}
		protected override ASPxDataUpdateValues CreateDataUpdateValues(object key, ParameterCollection updateParams) {
			ASPxDataUpdateValues updateValues = new ASPxDataUpdateValues(key);
			FillEditDictionaries(updateValues.OldValues, updateValues.NewValues, updateValues.Keys, key);
			return updateValues;
		}
		protected override ASPxDataDeleteValues CreateDataDeleteValues(object key) {
			ASPxDataDeleteValues deleteValues = new ASPxDataDeleteValues(key);
			// The delete arguments capture the current value of every data column, not only the
			// edited ones.
			foreach (TreeListDataColumn column in RenderHelper.AllDataColumns) {
				deleteValues.Values[column.FieldName] = GetRecordValue(key, column.FieldName);
			}
			FillEditKeys(deleteValues.Keys, key);
			return deleteValues;
		}
		protected override bool ParseEditorValue(object recordKey, string fieldName, string valueFromClient, bool isNew, out object parsedValue) {
			parsedValue = null;
			bool result = true;
			// For a new node, the client parent key passes through unparsed; CheckEditDictionary
			// resolves it later.
			if (isNew && fieldName == ParentRecordKeyName) {
				parsedValue = valueFromClient;
			} else {
				IWebGridDataColumnBase column = GetDataColumnByKey(fieldName);
				if (column != null) {
					object value = TreeList.UpdateClientValue(valueFromClient, column, isNew, TreeListNode.PrepareKey(recordKey));
					parsedValue = DataHelper.ConvertEditingValue(value, fieldName);
				} else if (!string.IsNullOrEmpty(TreeList.ParentFieldName) && fieldName == TreeList.ParentFieldName) {
					parsedValue = DataHelper.ConvertEditingValue(valueFromClient, fieldName);
				} else {
					// Any other unknown field is reported as unparsable.
					result = false;
				}
			}
			return result;
		}
		protected override bool ValidateInsertedRecordCore(object key) {
			return ValidateNode(key, true);
		}
		protected override bool ValidateUpdatedRecordCore(object key) {
			return ValidateNode(key, false);
		}
		protected override IEnumerable<object> GetCurrentPageRecordKeys() {
			IEnumerable<TreeListNode> nodes = DataHelper.CreateNodeIterator(TreeList.RootNode, false).All;
			// Node keys are held as strings and are converted back to typed key values.
			return nodes.Select(n => DataHelper.ConvertKeyValue(n.Key));
		}
		protected override object GetRecordValue(object key, string fieldName) {
			TreeListNode node = GetNode(key);
			if (node == null)
				return null;
			return node.GetValue(fieldName);
		}
		protected override string GetRecordKeyForScript(object key) {
			return GetNodeKey(key);
		}
		protected override object ConvertClientKeyValue(string value, bool isNew) {
			// Keys of new nodes stay as GUID strings so they match the client insert state and
			// InsertedNodesKeyHash.
			if (isNew && value.StartsWith(DXClientGuidKey))
				return value;
			return DataHelper.ConvertKeyValue(value);
		}
		protected override bool CanDeleteRecord(object itemKey) {
			TreeListNode node = GetNode(itemKey);
			return node != null;
		}
		TreeListNode GetNode(object key) {
			return DataHelper.GetNodeByKey(GetNodeKey(key));
		}
		string GetNodeKey(object key) {
			return TreeListNode.PrepareKey(key);
		}
		void FillEditDictionaries(OrderedDictionary oldValues, OrderedDictionary newValues, OrderedDictionary keys, object key) {
			// New records take values from the inserted-values map and get no old values; existing
			// records read their old values from the node.
			bool isNewRecord = oldValues == null;
			Dictionary<string, object> values = GetClientRecordValues(key, isNewRecord);
			// With no client values, the dictionaries stay empty, and keys are not filled either.
			if (values == null) return;
			foreach (KeyValuePair<string, object> pair in values) {
				string fieldName = pair.Key;
				if (!isNewRecord) {
					oldValues[fieldName] = GetRecordValue(key, fieldName);
				}
				newValues[fieldName] = pair.Value;
			}
			if (keys != null) {
				FillEditKeys(keys, key);
			}
		}
		void CheckEditDictionary(OrderedDictionary orderedDictionary, GetDataSourceParametersMode mode) {
			var parameters = DataHelper.GetDataSourceParameters(TreeList.GetDataSourceView(), mode);
			// An empty parameter collection is treated like none, so no field is filtered out.
			if (parameters != null && parameters.Count == 0)
				parameters = null;
			var values = new Dictionary<string, object>();
			// For inserts, the resolved parent key is added first and the two client-only entries
			// are removed. Example: with ParentFieldName "ParentID", parameters {Name}, and
			// entries {DX_ParentRecordKey_DX:"5", Name:"A", Extra:1}, the result is
			// {ParentID:converted 5, Name:"A"}.
			if (mode == GetDataSourceParametersMode.Insert) {
				values[TreeList.ParentFieldName] = GetInsertedNodeParentNodeKeyValue(orderedDictionary);
				orderedDictionary.Remove(ParentRecordKeyName);
				orderedDictionary.Remove(ClientRecordKeyName);
			}
			foreach (DictionaryEntry entry in orderedDictionary) {
				string fieldName = entry.Key.ToString();
				if (parameters == null || parameters[fieldName] != null) {
					values[fieldName] = entry.Value;
				}
			}
			// The dictionary is rebuilt in place, with DBNull mapped to null.
			orderedDictionary.Clear();
			foreach (KeyValuePair<string, object> pair in values) {
				object value = pair.Value;
				if (value == System.DBNull.Value)
					value = null;
				orderedDictionary.Add(pair.Key, value);
			}
		}
		void FillEditKeys(OrderedDictionary keys, object key) {
			string keyFieldName = TreeList.KeyFieldName;
			keys.Add(keyFieldName, key);
		}
		bool ValidateNode(object key, bool isNew) {
			TreeListNodeValidationEventArgs validationArgs = new TreeListNodeValidationEventArgs(isNew);
			if (isNew) {
				FillEditDictionaries(null, validationArgs.NewValues, null, key);
			} else {
				FillEditDictionaries(validationArgs.OldValues, validationArgs.NewValues, validationArgs.Keys, key);
			}
			// The string-value and editor-property checks are skipped under MVC rendering.
			if (!MvcUtils.IsMvcRender) {
				bool isNewRecord = validationArgs.OldValues == null;
				Dictionary<string, object> values = TreeList.GetFieldValuesForValidation(validationArgs.NewValues, key, isNewRecord);
				if (ASPxGridBase.NeedValidatePotentiallyDangerousValuesInBatchEditMode(TreeList.Page))
					DevExpressRequestValidator.ValidateRequestStringValues(values.Values);
				if (ASPxWebControl.BackwardCompatibility.UseEditorPropertiesInDataControlValidation)
					FillEditorPropertiesErrorsDictionary(values, validationArgs);
			}
			// Handlers see the filled values before errors are collected; the record counts as
			// valid only if no error remains.
			TreeList.RaiseNodeValidating(validationArgs);
			LoadNodeValidationErrors(GetNodeKey(key), validationArgs);
			return !validationArgs.HasErrors;
		}
		void FillEditorPropertiesErrorsDictionary(Dictionary<string, object> values, TreeListNodeValidationEventArgs e) {
			Dictionary<IWebGridDataColumnBase, string> propertyErrors = TreeList.ValidateIsEditorPostBackValuesSecure(values);
			e.SetEditorPropertiesErrors(propertyErrors);
		}
		protected internal Dictionary<string, object> GetClientRecordValues(object key, bool isNewRecord) {
			// Inserted and updated records come from separate client maps keyed by record key.
			Dictionary<object, Dictionary<string, object>> source = isNewRecord ? ClientInsertedValues : ClientUpdatedValues;
			if (!source.ContainsKey(key))
				return null;
			return source[key];
		}
		void LoadNodeValidationErrors(string nodekey, TreeListNodeValidationEventArgs e) {
			Dictionary<IWebGridDataColumnBase, string> errors = new Dictionary<IWebGridDataColumnBase, string>();
			Dictionary<string, string> nodeErrors = TreeList.GetMergedColumnValidationErrors(e);
			foreach (string fieldName in nodeErrors.Keys) {
				// Errors for fields without an edit column are not kept per column.
				IWebGridDataColumnBase column = EditColumns.FirstOrDefault(c => c.FieldName == fieldName);
				if (column != null) {
					errors[column] = nodeErrors[fieldName];
				}
			}
			LoadValidationErrorsCore(new BatchEditRecordValidationErrors(nodekey, TreeList.PatchNodeErrorText(e.NodeError), errors));
		}
		public static void LoadInsertNodesState(Dictionary<string, Dictionary<string, string>> insertState, List<TreeListNodeInfo> insertNodeState) {
			// Roots are the entries whose parent is an existing node or the root, meaning the
			// parent key is not GUID-prefixed. Every entry must contain both client key names.
			List<Dictionary<string, string>> list = insertState.Where(i => !i.Value[ParentRecordKeyName].StartsWith(DXClientGuidKey)).Select(i => i.Value).ToList();
			LoadNodesInsertState(insertNodeState, list, insertState);
		}
		/// <summary>
		/// This builds the tree recursively: the children of a node are the entries whose client
		/// parent key equals that node's client key. For example, A (parent "0") and B (parent A's
		/// GUID key) yield A with child B. An entry whose GUID parent matches no loaded node is
		/// never reached.
		/// </summary>
		protected static void LoadNodesInsertState(List<TreeListNodeInfo> nodes, List<Dictionary<string, string>> values, Dictionary<string, Dictionary<string, string>> state) {
			foreach (Dictionary<string, string> value in values) {
				TreeListNodeInfo node = new TreeListNodeInfo() {
					NodeKey = value[ClientRecordKeyName],
					ParentNodeKey = value[ParentRecordKeyName]
				};
				nodes.Add(node);
				// All client pairs, including the two client key entries, are copied into Values.
				foreach (var p in value) {
					node.Values.Add(p.Key, p.Value);
				}
				var childRows = state.Where(i => i.Value[ParentRecordKeyName] == node.NodeKey).Select(i => i.Value).ToList();
				LoadNodesInsertState(node.ChildNodes, childRows, state);
			}
		}
	}
}
