using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Web.Script.Serialization;
using System.Data;


namespace Ad.JsonEx
{
	public class JsonUtil
	{
		/// <summary>
		/// Returns one Hashtable per row, keyed by column name, with every value turned into a
		/// string. DBNull becomes an empty string.
		/// </summary>
		public static List<Hashtable> ConvertDataTableToHashTable(DataTable dtIn)
		{
			List<Hashtable> dataHashTableList = new List<Hashtable>();
			foreach (DataRow dr in dtIn.Rows)
			{
				Hashtable hashTable = new Hashtable();
				foreach (DataColumn dtCol in dtIn.Columns)
				{
					// Column names are unique within a DataTable, so Add does not meet a duplicate
					// key here.
					hashTable.Add(dtCol.ColumnName, dr[dtCol.Ordinal].ToString());
				}
				dataHashTableList.Add(hashTable);
			}
			return dataHashTableList;
		}

		/// <summary>
		/// To generate json from generic datatable
		/// </summary>
		/// <param name="dt">DataTable</param>
		/// <returns>string</returns>
		public static string JSON_DataTable(DataTable dt)
		{
			// start of JSON
			StringBuilder sbJson = new StringBuilder();
			// Output shape: {"TABLE":[{"ROW":[{"COL":[{"DATA":"a"},{"DATA":"b"}]}]}]}.
			sbJson.Append("{ ");
			sbJson.Append("\"TABLE\":[{ ");
			// adding ROWS 
			sbJson.Append("\"ROW\":[ ");
			// adding each roe 
			for (int i = 0; i < dt.Rows.Count; i++)
			{
				sbJson.Append("{ ");
				// adding ROWS 
				sbJson.Append("\"COL\":[ ");

				// adding each col ..
				for (int j = 0; j < dt.Columns.Count; j++)
				{
					// col Seperation
					if (j < (dt.Columns.Count - 1))
					{
						sbJson.Append("{\"DATA\":\"" + EncodeJsonString(dt.Rows[i][j].ToString()) + "\"},");
					}
					// end of col
					else if (j == dt.Columns.Count - 1)
					{
						sbJson.Append("{\"DATA\":\"" + EncodeJsonString(dt.Rows[i][j].ToString()) + "\"}");
					}
				}

				// Row Seperation
				if (i == dt.Rows.Count - 1)
				{
					// The last row gets no trailing comma.
					sbJson.Append("]} ");
				}
				else
				{
					sbJson.Append("]}, ");
				}
			}

			// End of Json
			sbJson.Append("]}]}");
			return sbJson.ToString();

		}
		/// <summary>
		/// To Create Json request from the DataTable Values..
		/// </summary>
		/// <param name="dt">DataTable with Rows and Columns</param>
		/// <returns>string</returns>
		public static string CreateJsonParameters(DataTable dt)
		{
			/*
			 Step 1 : Start of the Json with '{'
			 Step 2 : name for Properties with '"Head":['
			 Step 3 : Generate key value pair for number of rows from 0 - rows.count as '{' key ':' value '}'.
			 Step 4 : Append ',' after each proerty 
				if it is less than count , if last property then to append '}'
				if it is greater than count , Stop the iteration.
			 Step 5 : Append ']' at end 
			 Step 6 : Append '}' at end .
			*/
			StringBuilder JsonString = new StringBuilder();
			// Step 1 & 5 : Checking for the values of DataTable
			if (dt != null && dt.Rows.Count > 0)
			{
				// Output shape: {"Head":[{"col1":"v1","col2":"v2"},{...}]}, with all values
				// written as strings.
				JsonString.Append("{ ");
				JsonString.Append("\"Head\":[ ");
				// Step 3 : Generate key value pair for number of rows 
				for (int i = 0; i < dt.Rows.Count; i++)
				{
					JsonString.Append("{ ");
					for (int j = 0; j < dt.Columns.Count; j++)
					{
						// Step 4 : check for the last value of the count
						if (j < dt.Columns.Count - 1)
						{
							JsonString.Append("\"" + EncodeJsonString(dt.Columns[j].ColumnName) + "\":" + "\"" + EncodeJsonString(dt.Rows[i][j].ToString()) + "\",");
						}
						// If it is last value then stop iterating for count.
						else if (j == dt.Columns.Count - 1)
						{
							JsonString.Append("\"" + EncodeJsonString(dt.Columns[j].ColumnName) + "\":" + "\"" + EncodeJsonString(dt.Rows[i][j].ToString()) + "\"");
						}
					}

					// Step 4 : to check for the last  rows.count.
					if (i == dt.Rows.Count - 1)
					{
						JsonString.Append("} ");
					}
					else
					{
						JsonString.Append("}, ");
					}
				}

				// Step 5 & 6 :Close the json values.
				JsonString.Append("]}");

				return JsonString.ToString();
			}
			else
			{
				// A null or row-less table yields null, not an empty JSON object.
				return null;
			}
		}


		public static string ToJSONString(DataSet ds)
		{
			StringBuilder stb = new StringBuilder();
			stb.Append("{");
			foreach (DataTable dt in ds.Tables)
			{
				string tbJson = ToJSONString(dt);
				stb.AppendFormat("'{0}':{1}", EscapeJsonChars(dt.TableName.ToLower()), tbJson);
				stb.AppendFormat(",");
			}
			if (ds.Tables.Count > 0)
			{
				// Each table is followed by a comma; this drops the one after the last table. It
				// is guarded so an empty set keeps its opening brace.
				stb.Remove(stb.Length - 1, 1);
			}
			stb.Append("}");
			return stb.ToString();
		}

		public static string ToJSONString(DataTable dt)
		{
			StringBuilder stb = new StringBuilder();
			stb.Append("{");
			stb.Append("'rows':[");
			if (dt.Rows.Count > 0)
			{
				foreach (DataRow dr in dt.Rows)
				{
					stb.AppendFormat("{{");
					foreach (DataColumn dc in dt.Columns)
					{
						string value = dr[dc.ColumnName].ToString();
						if (dc.DataType == System.Type.GetType("System.DateTime"))
						{
							// Null or empty dates keep their text unchanged; only real values are
							// parsed and reformatted.
							if (dr[dc.ColumnName] == DBNull.Value || string.IsNullOrEmpty(value))
							{ }
							else
							{
								value = DateTime.Parse(value).ToString("dd/MMM/yyyy HH:mm:ss");
							}
						}

						stb.AppendFormat("'{0}':'{1}'", EscapeJsonChars(dc.ColumnName.ToLower()), EscapeJsonChars(value));
						stb.AppendFormat(",");
					}
					// Drops the comma after the last column of the row.
					stb.Remove(stb.Length - 1, 1);
					stb.AppendFormat("}}");
					stb.AppendFormat(",");
				}
				// Drops the comma after the last row; runs only when rows exist, so the opening
				// bracket of 'rows' is never removed.
				stb.Remove(stb.Length - 1, 1);
			}
			stb.AppendFormat("]");
			stb.Append("}");
			return stb.ToString();
		}

		public static string EscapeJsonChars(string text)
		{
			return EncodeJsonString(text);
		}

		private static string EncodeJsonString(string text)
		{
			// The serializer returns the string wrapped in double quotes with special characters
			// escaped; the outer quotes are cut off so callers can place the text inside their own
			// quotes. Null is treated as an empty string, so the result is never null.
			string quoted = new JavaScriptSerializer().Serialize(text ?? string.Empty);
			return quoted.Substring(1, quoted.Length - 2);
		}

		private static DataTable ChangeDateColumnType(DataTable dt)
		{
			// Clone copies the schema without rows, so DateTime columns can be switched to string
			// before any data is added. ADO.NET refuses a DataType change once a column holds
			// data.
			DataTable newdt = dt.Clone();
			for (int i = 0; i < newdt.Columns.Count; i++)
			{
				if (newdt.Columns[i].DataType.Name == "DateTime")
				{
					newdt.Columns[i].DataType = typeof(string);
				}
			}

			foreach (DataRow dr in dt.Rows)
			{
				DataRow row = newdt.NewRow();
				foreach (DataColumn column in dt.Columns)
				{
					// DBNull dates take the else branch and stay DBNull in the string column.
					if (column.DataType.Name == "DateTime" && dr[column.ColumnName] != DBNull.Value)
					{
						string value = DateTime.Parse(dr[column.ColumnName].ToString()).ToString("dd/MMM/yyyy HH:mm:ss");
						row[column.ColumnName] = value;
					}
					else
					{
						row[column.ColumnName] = dr[column.ColumnName];
					}
				}
				newdt.Rows.Add(row);
			}
			return newdt;
		}

		public static string ToString(DataSet ds)
		{
			JavaScriptSerializer serializer=new JavaScriptSerializer();
			Hashtable dsResult = new Hashtable();
			foreach (DataTable dt in ds.Tables)
			{
				DataTable newdt = ChangeDateColumnType(dt);
				for (int i = 0; i < newdt.Columns.Count; i++)
				{
					// Only the clone is renamed, so the caller's column names are untouched.
					newdt.Columns[i].ColumnName = newdt.Columns[i].ColumnName.ToLower();
				}

				List<Dictionary<string, object>> rows = new List<Dictionary<string, object>>();
				foreach (DataRow row in newdt.Rows)
				{
					Dictionary<string, object> dicrow = new Dictionary<string, object>();
					foreach (DataColumn col in newdt.Columns)
					{
						dicrow.Add(col.ColumnName, row[col]);
					}
					rows.Add(dicrow);
				}

				Hashtable tableResult = new Hashtable();
				tableResult.Add("rows", rows);
				// Hashtable.Add throws if two tables give the same lower-cased name.
				dsResult.Add(newdt.TableName.ToLower(), tableResult);

			}

			// Values keep their column types except dates, which are already strings here.
			return serializer.Serialize(dsResult);
		}
		public static string ToString(DataTable dt)
		{
			DataSet ds = new DataSet();
			// A DataTable can belong to only one DataSet, so a copy is added and the caller's
			// table stays where it is.
			ds.Tables.Add(dt.Copy());
			return ToString(ds);
		}

	}
}
