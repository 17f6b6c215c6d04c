using App.Uploads;

namespace App.Uploads {
  internal sealed class SessionCommand:SessionBase {
    public SessionCommand(object owner,object context,TransferController controller):base(owner,context) {
      transferController=controller;
    }

    public void WriteEmptyValue(string target) {
      a(target);
      LN();
    }

    public void ReplaceHistory(string target) {
      Request request=new Request();
      // The request must be filled in before the history is cleared, so a ProviderException thrown
      // here leaves the existing history untouched.
      a("",target,"",request);
      // Clearing before adding leaves exactly one request in the history.
      Lu().Clear();
      Lu().Add(request);
      a(target);
      LS();
    }

    public bool TryExecute(string target) {
      Request request=new Request();
      bool succeeded;
      try {
        a("",target,"",request);
        succeeded=true;
      } catch(ProviderException) {
        succeeded=false;
      }
      return succeeded;
    }

    public void PollUntilIdle(string target) {
      a(target);
      // The do-while calls LA at least once, even when LC already yields zero.
      do {
        LA();
      } while(M(LC())>0);
    }

    public void SelectItem(string target,string item) {
      a(target);
      si(item);
    }

    public void Reload(string target) {
      WriteEmptyValue(target);
    }

    public void AppendWithValue(string target,string value) {
      Request request=new Request();
      a("",target,"",request);
      request.wT(value);
      Lu().Clear();
      Lu().Add(request);
      a(target);
      Lo();
    }

    public void ActivateWith(string target,string value) {
      a(target);
      g(true);
      sb(value);
    }

    private TransferController transferController;
  }
}
