/*
 * Names the per-icon fields, from Key through LastOrder.
 */
namespace VMSReport
{
	public enum VMSColumn
	{

		Key, Name, Memo, MemoBase, OptionDisplay, GraphDisplay,
		TableDisplay, InputDataDisplay, MaxRows, OptionBase, GraphBase,
		TableBase, InputDataBase, LastOrder
	}
}
