using System;
using System.Collections.Generic;
namespace CalbeTra;

/// <summary>
/// Base of the classes that check their own data: ValidData collects the errors found with
/// AddErrorMsg, IsValid tells whether there are none, ErrorMessage gives them one per line.
/// </summary>
public class C_ValidData
{
	private readonly List<string> _errors = new List<string>();

	public bool IsValid => _errors.Count == 0;

	public string ErrorMessage => string.Join(Environment.NewLine, _errors);

	public void CleaErrors()
	{
		_errors.Clear();
	}

	public void AddErrorMsg(string pErrorMsg)
	{
		_errors.Add(pErrorMsg);
	}

	/// <summary>
	/// Checks the data and returns IsValid; each derived class adds its own checks.
	/// </summary>
	public virtual bool ValidData()
	{
		return IsValid;
	}
}
