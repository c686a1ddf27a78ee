/*
 * Delegate type mapping an ArrayList of Item parameters to a DataSet.
 */
using System.Data;
using HelperLibrary;

namespace FenteNia
{
    public delegate DataSet DelegateRequest(ArrayList<Item> Parameters);
}
