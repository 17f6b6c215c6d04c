// Loaded into the stand-in servers with node --require: a 204 No Content answer carries
// Content-Length: 0. Mono's HttpWebRequest, which runs the tests, now and then fails the next
// request on a kept-alive connection whose last answer was a 204 without it ("Error writing headers").
const http = require('http');
const writeHead = http.ServerResponse.prototype.writeHead;
http.ServerResponse.prototype.writeHead = function (statusCode, ...rest) {
  if (statusCode === 204 && !this.headersSent) this.setHeader('Content-Length', '0');
  return writeHead.call(this, statusCode, ...rest);
};
