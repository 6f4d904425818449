using System;
using System.Collections.Generic;
using DraraVan.Columns;
using DraraVan.Connectors;

namespace DraraVan.Data
{
	public class Factory
	{
		/// <summary>
		/// Convert a Connectors.Item instance to a Data.Base... instance.
		/// </summary>
		/// <param name="item"></param>
		/// <returns></returns>
		static public BaseData ToClass(Connectors.Item item)
		{
			// Throws if the item holds no ContentType value.
			var contentType = item.KeyValuePairs[BaseData.cContentType];
			
			// A task's content type value is "Task"; any other value yields null.
			if (contentType == Query.cContentTypeTask)
				return new TaskData(item);

			return null;
		}

		static public BaseData ToClass(Connectors.List container, SortedList<BaseColumn, object> keyValuePairs)
		{
			// Built but not used.
			var contentType = new SingleText(BaseData.cContentType);
			var item        = new Item(null, container, keyValuePairs);

			return ToClass(item);
		}

		static public BaseData ToClass(Connectors.List container, SortedList<string, string> keyValuePairs)
		{
			var item = new Item(null, container, keyValuePairs);

			return ToClass(item);
		}
	}
}
